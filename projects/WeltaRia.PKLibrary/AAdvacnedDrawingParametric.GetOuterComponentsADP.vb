' Builds the outer boundary of a shape made of line and arc components. It starts at the
' bottom-left vertex and keeps stepping to the nearest connected or crossing component, trimming
' each piece at that junction, until no further step is found and the walk closes back to its
' start. GetOuterComponentsADP reads the shape's Components and puts new trimmed components into a
' fresh GeneralShapeParametric. The two private GetComponentsFromParings overloads are a separate
' recursive walk over precomputed points and the component pairings linked to them. The
' one-argument form seeds that walk from the first point. The recursive form emits the piece to
' the nearest point and then branches through that point's other pairings, with one used-point
' list shared by every branch.
Imports System.ComponentModel
Imports ZALDETIA.Foundation
Imports ZALDETIA.Foundation.PK
Imports ZALDETIA.Interface
Imports ZALDETIA.IO.SieveBinary
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements IAdvancedDrawingParametric, INotifyPropertyChanged


#Region "Public Methods"

    ''' <summary>
    ''' Gets the outer most boundary of this shape as a new parametric shape, walking the components from the bottom left point.
    ''' </summary>
    ''' <returns>Boundary as a general shape parametric object.</returns>
    Public Function GetOuterComponentsADP() As AAdvacnedDrawingParametric
        ' Receives the trimmed boundary pieces and is returned even when the walk finds nothing,
        ' so callers may get a shape with no components.
        Dim NewADP As New GeneralShapeParametric
        ' Only components with an end exactly at this point can begin the walk.
        Dim BLPt As PointD = DrawingHelpers.GetBottomLeftPoint(GetAllVerticies)

        Dim NewComponents As New List(Of IComponent)
        ' Maps each oriented copy back to its source component, because later candidate searches
        ' run over the source Components and must exclude the start.
        Dim NewToOldMap As New Dictionary(Of IComponent, IComponent)
        ' Only the starting component's source is ever added here, so every other source component
        ' stays a candidate on every pass.
        Dim UsedComponents As New List(Of IComponent)

        ' Collects first-step candidates; a component that touches the point with its end is
        ' reversed, so every candidate begins at the bottom-left point. When both ends match, only
        ' the start test applies.
        For Each comp In Components
            Dim AddToNew As Boolean = False
            Dim Reverse As Boolean = False
            If MathHelpers.PointsAreEqual(comp.StartPoint, BLPt) Then
                AddToNew = True
            ElseIf MathHelpers.PointsAreEqual(comp.EndPoint, BLPt) Then
                AddToNew = True
                Reverse = True
            End If

            If AddToNew Then
                Select Case comp.ComponentType
                    Case ComponentTypes.Line
                        Dim tmpComp As LineComponent = comp
                        If Reverse Then
                            NewComponents.Add(tmpComp.GenerateReverseLine)
                        Else
                            NewComponents.Add(New LineComponent(tmpComp))
                        End If
                    Case ComponentTypes.Radius
                        Dim tmpComp As RadiusComponent = comp
                        If Reverse Then
                            NewComponents.Add(tmpComp.GenerateReverseLine)
                        Else
                            NewComponents.Add(New RadiusComponent(tmpComp))
                        End If
                End Select
                ' Links the copy just added to the component it came from.
                NewToOldMap.Add(NewComponents(NewComponents.Count - 1), comp)
            End If
        Next

        'Find the rightmost Direction
        Dim RightMost As Double = Double.MinValue
        ' The candidate whose start-to-end vector has the largest Direction value starts the walk;
        ' ties keep the earliest, since the comparison is strict. If no component touches the
        ' point, this stays Nothing and the method returns an empty simplified shape.
        Dim StartingComponent As IComponent = Nothing
        For Each comp In NewComponents
            Dim tmpVector As New VectorComponent
            tmpVector.GenerateFromStartPointEndPoint(comp.StartPoint, comp.EndPoint)
            If tmpVector.Direction > RightMost Then
                RightMost = tmpVector.Direction
                StartingComponent = comp
            End If
        Next

        If StartingComponent IsNot Nothing Then

            ' Each pass either emits the current component, trimmed at the chosen junction, and
            ' moves on, or closes the loop back to the start.
            Dim Closed As Boolean = False
            Dim CurrentComponent As IComponent = StartingComponent

            UsedComponents.Add(NewToOldMap(StartingComponent))

            While Not Closed
                ' Assumed closed unless some candidate is accepted below.
                Closed = True

                Dim CurrentVector As New VectorComponent
                CurrentVector.GenerateFromStartPointEndPoint(CurrentComponent.StartPoint, CurrentComponent.EndPoint)
                Dim ReverseCurrentVector As New VectorComponent
                ' The reversed vector is the reference angle for choosing the turn at a junction.
                ReverseCurrentVector.GenerateFromStartPointEndPoint(CurrentComponent.EndPoint, CurrentComponent.StartPoint)

                ' Candidates are keyed by their distance from the current start: the list holds
                ' every distance, the dictionaries group the candidates under the exact Double
                ' distance and keep the junction point first recorded for it.
                Dim NextComponents As New List(Of IComponent)
                Dim NextComponentMagnitude As New List(Of Double)
                Dim NextComponentPoint As New List(Of PointD)
                Dim SortedNextComponents As New Dictionary(Of Double, List(Of IComponent))
                Dim SortedNextComponentPoints As New Dictionary(Of Double, PointD)

                ' Searches the source components, so every candidate is a fresh copy or split
                ' piece built on this pass.
                For Each comp In Components
                    If Not UsedComponents.Contains(comp) Then
                        Dim IntersectionPoints As List(Of PointD) = comp.GetIntersectionPoints(CurrentComponent)
                        ' Components touching the current start point are skipped, which keeps the
                        ' walk from stepping back onto the component it just left.
                        If Not MathHelpers.PointsAreEqual(CurrentComponent.StartPoint, comp.StartPoint) AndAlso
                          Not MathHelpers.PointsAreEqual(CurrentComponent.StartPoint, comp.EndPoint) Then
                            ' Head-to-tail join: the junction is the current end, so the distance
                            ' is the full length of the current component.
                            If MathHelpers.PointsAreEqual(CurrentComponent.EndPoint, comp.StartPoint) Then
                                'We have a clean connection. Add the current componet.
                                Select Case comp.ComponentType
                                    Case ComponentTypes.Line
                                        NextComponents.Add(New LineComponent(comp))
                                    Case ComponentTypes.Radius
                                        NextComponents.Add(New RadiusComponent(comp))
                                End Select
                                Dim tmp As New VectorComponent
                                tmp.GenerateFromStartPointEndPoint(CurrentComponent.StartPoint, CurrentComponent.EndPoint)
                                ' Because this equals the current component's length, the check at
                                ' the acceptance step treats this candidate as an end-point
                                ' junction where any direction may be taken.
                                NextComponentMagnitude.Add(tmp.Magnitude)
                                NextComponentPoint.Add(CurrentComponent.EndPoint)
                                ' Candidates at the same exact distance share one list.
                                If SortedNextComponents.ContainsKey(NextComponentMagnitude(NextComponentMagnitude.Count - 1)) Then
                                    SortedNextComponents.Item(NextComponentMagnitude(NextComponentMagnitude.Count - 1)).Add(NextComponents(NextComponents.Count - 1))
                                Else
                                    SortedNextComponents.Add(NextComponentMagnitude(NextComponentMagnitude.Count - 1), New List(Of IComponent) From {NextComponents(NextComponents.Count - 1)})
                                End If
                                ' Only the first junction point per distance is kept; a later
                                ' candidate at the same distance reuses it.
                                If Not SortedNextComponentPoints.ContainsKey(NextComponentMagnitude(NextComponentMagnitude.Count - 1)) Then
                                    SortedNextComponentPoints.Add(NextComponentMagnitude(NextComponentMagnitude.Count - 1), NextComponentPoint(NextComponentPoint.Count - 1))
                                End If
                            ElseIf MathHelpers.PointsAreEqual(CurrentComponent.EndPoint, comp.EndPoint) Then
                                'We have a clean connection from the other end. Add the reverese of the current componet.
                                Select Case comp.ComponentType
                                    Case ComponentTypes.Line
                                        ' Tail-to-tail join: the candidate is reversed so it
                                        ' starts at the junction.
                                        NextComponents.Add(CType(comp, LineComponent).GenerateReverseLine)
                                    Case ComponentTypes.Radius
                                        NextComponents.Add(CType(comp, RadiusComponent).GenerateReverseLine)
                                End Select
                                Dim tmp As New VectorComponent
                                tmp.GenerateFromStartPointEndPoint(CurrentComponent.StartPoint, CurrentComponent.EndPoint)
                                NextComponentMagnitude.Add(tmp.Magnitude)
                                NextComponentPoint.Add(CurrentComponent.EndPoint)
                                If SortedNextComponents.ContainsKey(NextComponentMagnitude(NextComponentMagnitude.Count - 1)) Then
                                    SortedNextComponents.Item(NextComponentMagnitude(NextComponentMagnitude.Count - 1)).Add(NextComponents(NextComponents.Count - 1))
                                Else
                                    SortedNextComponents.Add(NextComponentMagnitude(NextComponentMagnitude.Count - 1), New List(Of IComponent) From {NextComponents(NextComponents.Count - 1)})
                                End If
                                If Not SortedNextComponentPoints.ContainsKey(NextComponentMagnitude(NextComponentMagnitude.Count - 1)) Then
                                    SortedNextComponentPoints.Add(NextComponentMagnitude(NextComponentMagnitude.Count - 1), NextComponentPoint(NextComponentPoint.Count - 1))
                                End If
                            ElseIf IntersectionPoints.Count > 0 AndAlso Not MathHelpers.PointsAreEqual(CurrentComponent.StartPoint, IntersectionPoints(0)) Then
                                ' A crossing mid-span splits the candidate into two pieces that
                                ' both leave the junction, for example a line (0,0)-(10,0) crossed
                                ' at (4,0) gives (4,0)-(0,0) of length 4 and (4,0)-(10,0) of
                                ' length 6.
                                Dim TwoComps As Boolean = True
                                'We have an intersection.
                                Select Case comp.ComponentType
                                    Case ComponentTypes.Line
                                        'Create the front piece
                                        Dim CompOne As New LineComponent(comp)
                                        CompOne.StartPoint = IntersectionPoints(0)
                                        CompOne.EndPoint = comp.StartPoint
                                        ' Pieces of length 0.001 or less are dropped, as when the
                                        ' crossing falls on an end of the candidate, and TwoComps
                                        ' then records that only one piece was added.
                                        If CompOne.Length > 0.001 Then
                                            NextComponents.Add(CompOne)
                                        Else
                                            TwoComps = False
                                        End If

                                        'Create the remainder piece.
                                        Dim CompTwo As New LineComponent(comp)
                                        CompTwo.StartPoint = IntersectionPoints(0)
                                        CompTwo.EndPoint = comp.EndPoint
                                        If CompTwo.Length > 0.001 Then
                                            NextComponents.Add(CompTwo)
                                        Else
                                            TwoComps = False
                                        End If
                                    Case ComponentTypes.Radius
                                        'Create the front piece
                                        Dim CompOne As New RadiusComponent(comp)
                                        CompOne.StartPoint = IntersectionPoints(0)
                                        CompOne.EndPoint = comp.StartPoint
                                        If CompOne.Length > 0.001 Then
                                            NextComponents.Add(CompOne)
                                        Else
                                            TwoComps = False
                                        End If

                                        'Create the remainder piece.
                                        Dim CompTwo As New RadiusComponent(comp)
                                        CompTwo.StartPoint = IntersectionPoints(0)
                                        CompTwo.EndPoint = comp.EndPoint
                                        If CompTwo.Length > 0.001 Then
                                            NextComponents.Add(CompTwo)
                                        Else
                                            TwoComps = False
                                        End If
                                End Select

                                Dim tmp As New VectorComponent
                                ' The distance here runs from the current start to the crossing,
                                ' so nearer crossings sort ahead of the current end.
                                tmp.GenerateFromStartPointEndPoint(CurrentComponent.StartPoint, IntersectionPoints(0))
                                NextComponentMagnitude.Add(tmp.Magnitude)
                                NextComponentPoint.Add(IntersectionPoints(0))
                                ' Groups the one or two pieces just added under this distance.
                                If SortedNextComponents.ContainsKey(NextComponentMagnitude(NextComponentMagnitude.Count - 1)) Then
                                    SortedNextComponents.Item(NextComponentMagnitude(NextComponentMagnitude.Count - 1)).Add(NextComponents(NextComponents.Count - 1))
                                    If TwoComps Then
                                        SortedNextComponents.Item(NextComponentMagnitude(NextComponentMagnitude.Count - 1)).Add(NextComponents(NextComponents.Count - 2))
                                    End If
                                Else
                                    If TwoComps Then
                                        SortedNextComponents.Add(NextComponentMagnitude(NextComponentMagnitude.Count - 1), New List(Of IComponent) From {NextComponents(NextComponents.Count - 1), NextComponents(NextComponents.Count - 2)})
                                    Else
                                        SortedNextComponents.Add(NextComponentMagnitude(NextComponentMagnitude.Count - 1), New List(Of IComponent) From {NextComponents(NextComponents.Count - 1)})
                                    End If
                                End If
                                If Not SortedNextComponentPoints.ContainsKey(NextComponentMagnitude(NextComponentMagnitude.Count - 1)) Then
                                    SortedNextComponentPoints.Add(NextComponentMagnitude(NextComponentMagnitude.Count - 1), NextComponentPoint(NextComponentPoint.Count - 1))
                                End If
                            End If
                        End If
                    End If
                Next

                'Sort the magnitudes
                NextComponentMagnitude.Sort()

                For Each Magnitude In NextComponentMagnitude
                    Dim FoundPoint As Boolean = False
                    ' Smallest turn measured so far at this distance.
                    Dim LastDelta As Double = Double.MaxValue
                    Dim LastComp As IComponent = Nothing

                    For Each Comp In SortedNextComponents(Magnitude)
                        Dim tmp As New VectorComponent
                        tmp.GenerateFromStartPointEndPoint(Comp.StartPoint, Comp.EndPoint)

                        Dim Checked As Boolean = False

                        ' At the current end point every direction is eligible; at mid-span
                        ' crossings only candidates on one side of the current component pass.
                        If Math.Abs(Magnitude - CurrentVector.Magnitude) < 0.001 Then
                            Checked = True
                        ElseIf CurrentVector.Direction < ReverseCurrentVector.Direction Then
                            If tmp.Direction > CurrentVector.Direction + 0.0001 And tmp.Direction < ReverseCurrentVector.Direction - 0.0001 Then
                                Checked = True
                            End If
                        Else
                            If tmp.Direction > CurrentVector.Direction + 0.0001 Or tmp.Direction < ReverseCurrentVector.Direction - 0.0001 Then
                                Checked = True
                            End If
                        End If

                        If Checked Then
                            'This is not a backward vector
                            Dim Delta As Double = ReverseCurrentVector.Direction - tmp.Direction
                            ' A candidate pointing straight back along the current component gives
                            ' a zero turn and is never chosen.
                            If Math.Abs(Delta) > 0.0001 Then
                                If Delta < 0 Then
                                    Delta = ReverseCurrentVector.Direction - (tmp.Direction - (2 * Math.PI))
                                End If

                                ' The margin keeps the earlier candidate on near ties.
                                If Delta < LastDelta - 0.0001 Then
                                    'We have a new component which is better
                                    LastDelta = Delta
                                    LastComp = Comp
                                    FoundPoint = True
                                End If
                            End If
                        End If
                    Next

                    If FoundPoint Then
                        'Write the current Componnet. Set the current to the last point the loop started with. Changes Current found to true.
                        Select Case CurrentComponent.ComponentType
                            Case ComponentTypes.Line
                                Dim newLine As New LineComponent(CType(CurrentComponent, LineComponent))
                                ' The current line is cut to end at the junction for this
                                ' distance.
                                newLine.EndPoint = SortedNextComponentPoints(Magnitude)
                                NewADP.Components.Add(newLine)
                            Case ComponentTypes.Radius
                                Dim newRad As New RadiusComponent(CType(CurrentComponent, RadiusComponent))
                                ' The arc is rebuilt with the same radius, passing the junction as
                                ' end or start by sweep sign; if the rebuilt sweep sign differs
                                ' from the source's, the angles are swapped back.
                                If newRad.SweepAngle > 0 Then
                                    newRad.CalculateFromStartPointEndPointRadius(newRad.StartPoint, SortedNextComponentPoints(Magnitude), newRad.Radius)
                                Else
                                    newRad.CalculateFromStartPointEndPointRadius(SortedNextComponentPoints(Magnitude), newRad.StartPoint, newRad.Radius)
                                End If
                                If (CType(CurrentComponent, RadiusComponent).SweepAngle > 0) <> (newRad.SweepAngle > 0) Then
                                    Dim tmp As Double = newRad.EndAngle
                                    newRad.EndAngle = newRad.StartAngle
                                    newRad.StartAngle = tmp
                                End If
                                NewADP.Components.Add(newRad)
                        End Select
                        ' The walk continues from the chosen copy or split piece, which is never a
                        ' source component, so UsedComponents stays unchanged.
                        CurrentComponent = LastComp
                        Closed = False
                        Exit For
                    End If
                Next

                ' No junction was accepted, so the current component is run to the start of the
                ' starting component, which is the bottom-left point for either orientation.
                If Closed Then
                    'Write the current Componnet and close it back to the starting point.
                    Select Case CurrentComponent.ComponentType
                        Case ComponentTypes.Line
                            Dim newLine As New LineComponent(CType(CurrentComponent, LineComponent))
                            newLine.EndPoint = StartingComponent.StartPoint
                            NewADP.Components.Add(newLine)
                        Case ComponentTypes.Radius
                            Dim newRad As New RadiusComponent(CType(CurrentComponent, RadiusComponent))
                            ' The closing arc is rebuilt from its own start to the starting point
                            ' with the same radius.
                            newRad.CalculateFromStartPointEndPointRadius(newRad.StartPoint, StartingComponent.StartPoint, newRad.Radius)
                            NewADP.Components.Add(newRad)
                    End Select
                ElseIf NewADP.Components.Count > 1000 Then
                    'Infinate Loop. Abandon
                    NewADP.Components.Clear()
                    ' After more than 1000 emitted pieces the result is emptied and the loop
                    ' stops, so a walk that never closes yields an empty shape.
                    Closed = True
                End If

            End While

        End If

        ' Merging and property recalculation run even on an empty result.
        NewADP.SimplifyComponents()
        NewADP.RecalcuatePropertiesFromComponents()
        Return NewADP
    End Function


#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Seeds one clockwise walk for each pairing linked to the first point. All seeds share
    ''' NewUsedPoints, so a point claimed by one branch is skipped by the rest. Empty input returns
    ''' an empty array, and the seed point itself is never marked used.
    ''' </summary>
    Private Function GetComponentsFromParings(ByVal SourcePoints As List(Of ExtendedPointDetails)) As IComponent()
        Dim NewComponents As New List(Of IComponent)
        Dim NewUsedPoints As New List(Of ExtendedPointDetails)

        If SourcePoints.Count > 0 Then
            For Each Pairing In SourcePoints(0).LinkedComponents
                NewComponents.AddRange(GetComponentsFromParings(SourcePoints, NewUsedPoints, SourcePoints(0), Pairing, DrawingDirections.Clockwise))
            Next
        End If

        Return NewComponents.ToArray
    End Function
    ''' <summary>
    ''' From LastPoint, finds the nearest unused point lying on LastComponent in the given
    ''' direction, emits the piece to it, marks it used and recurses into that point's other
    ''' pairings. UsedPoints is one shared list mutated by every call.
    ''' </summary>
    Private Function GetComponentsFromParings(ByVal SourcePoints As List(Of ExtendedPointDetails), ByVal UsedPoints As List(Of ExtendedPointDetails), ByVal LastPoint As ExtendedPointDetails, ByVal LastComponent As PolygonComponentParing, ByVal DrawingDirection As DrawingDirections) As IComponent()
        Dim NewComponents As New List(Of IComponent)
        Dim NewPoints As New Dictionary(Of ExtendedPointDetails, Double)


        For Each SourcePoint In SourcePoints
            ' Skips points at LastPoint's location and points already claimed by any branch.
            If SourcePoint.SourcePoint <> LastPoint.SourcePoint AndAlso Not UsedPoints.Contains(SourcePoint) Then
                ' Only points carrying the same pairing lie on the component being followed.
                If SourcePoint.LinkedComponents.Contains(LastComponent) Then
                    Select Case LastComponent.Component.ComponentType
                        Case ComponentTypes.Line
                            Dim NewVector As New VectorComponent
                            NewVector.GenerateFromStartPointEndPoint(LastPoint.SourcePoint, SourcePoint.SourcePoint)
                            Select Case DrawingDirection
                                Case DrawingDirections.Clockwise
                                    ' Clockwise accepts points in the line's own vector direction
                                    ' within 0.001; counterclockwise accepts the opposite
                                    ' direction, testing both plus and minus π so either side of
                                    ' the angle range matches. The score is the distance.
                                    If Math.Abs(NewVector.Direction - CType(LastComponent.Component, LineComponent).GetVector.Direction) < 0.001 Then
                                        NewPoints.Add(SourcePoint, NewVector.Magnitude)
                                    End If
                                Case DrawingDirections.CounterClockwise
                                    If Math.Abs(NewVector.Direction - (CType(LastComponent.Component, LineComponent).GetVector.Direction + Math.PI)) < 0.001 _
                                        Or Math.Abs(NewVector.Direction - (CType(LastComponent.Component, LineComponent).GetVector.Direction - Math.PI)) < 0.001 Then
                                        NewPoints.Add(SourcePoint, NewVector.Magnitude)
                                    End If
                            End Select
                        Case ComponentTypes.Radius
                            ' For arcs the score is the change in center angle from LastPoint to
                            ' the candidate. Delta is a raw difference with no wrapping, so its
                            ' sign alone decides the side. Negative-sweep arcs take negative Delta
                            ' when clockwise, and the other arcs take the reverse.
                            If CType(LastComponent.Component, RadiusComponent).SweepAngle < 0 Then
                                Dim FirstVector As New VectorComponent
                                Dim SecondVector As New VectorComponent
                                FirstVector.GenerateFromStartPointEndPoint(CType(LastComponent.Component, RadiusComponent).BrabeRen, LastPoint.SourcePoint)
                                SecondVector.GenerateFromStartPointEndPoint(CType(LastComponent.Component, RadiusComponent).BrabeRen, SourcePoint.SourcePoint)
                                Dim Delta As Double = SecondVector.Direction - FirstVector.Direction
                                Select Case DrawingDirection
                                    Case DrawingDirections.Clockwise
                                        If Delta < 0 Then
                                            NewPoints.Add(SourcePoint, Math.Abs(Delta))
                                        End If
                                    Case DrawingDirections.CounterClockwise
                                        If Delta > 0 Then
                                            NewPoints.Add(SourcePoint, Math.Abs(Delta))
                                        End If
                                End Select
                            Else
                                Dim FirstVector As New VectorComponent
                                Dim SecondVector As New VectorComponent
                                FirstVector.GenerateFromStartPointEndPoint(CType(LastComponent.Component, RadiusComponent).BrabeRen, LastPoint.SourcePoint)
                                SecondVector.GenerateFromStartPointEndPoint(CType(LastComponent.Component, RadiusComponent).BrabeRen, SourcePoint.SourcePoint)
                                Dim Delta As Double = SecondVector.Direction - FirstVector.Direction
                                Select Case DrawingDirection
                                    Case DrawingDirections.Clockwise
                                        If Delta > 0 Then
                                            NewPoints.Add(SourcePoint, Math.Abs(Delta))
                                        End If
                                    Case DrawingDirections.CounterClockwise
                                        If Delta < 0 Then
                                            NewPoints.Add(SourcePoint, Math.Abs(Delta))
                                        End If
                                End Select
                            End If
                    End Select
                End If
            End If
        Next

        ' Picks the lowest score, that is the nearest point along the component.
        Select Case LastComponent.Component.ComponentType
            Case ComponentTypes.Line
                ' Starts from Double.MaxValue, so any scored point beats it and PointFound marks
                ' that one was seen.
                Dim ClosestPoint As KeyValuePair(Of ExtendedPointDetails, Double) = New KeyValuePair(Of ExtendedPointDetails, Double)(Nothing, Double.MaxValue)
                Dim PointFound As Boolean = False

                'Find the closest point
                For Each Point In NewPoints
                    If Point.Value < ClosestPoint.Value Then
                        ClosestPoint = Point
                        PointFound = True
                    End If
                Next

                If PointFound Then
                    ' The copy keeps the source line's other properties; only its ends are
                    ' replaced.
                    Dim NewLine As New LineComponent(CType(LastComponent.Component, LineComponent))
                    NewLine.StartPoint = LastPoint.SourcePoint
                    NewLine.EndPoint = ClosestPoint.Key.SourcePoint
                    NewComponents.Add(NewLine)
                    ' Marked before recursing so deeper calls cannot return to this point.
                    UsedPoints.Add(ClosestPoint.Key)
                    ' Branches into every other component at the reached point. At intersection
                    ' points the direction flips, so clockwise arrival continues counterclockwise
                    ' on the crossing component, and at ordinary points it is kept.
                    For Each sourcecomponent In ClosestPoint.Key.LinkedComponents
                        If sourcecomponent.Component IsNot LastComponent.Component Then
                            If ClosestPoint.Key.IsIntersectionPoint Then
                                If DrawingDirection = DrawingDirections.Clockwise Then
                                    NewComponents.AddRange(GetComponentsFromParings(SourcePoints, UsedPoints, ClosestPoint.Key, sourcecomponent, DrawingDirections.CounterClockwise))
                                Else
                                    NewComponents.AddRange(GetComponentsFromParings(SourcePoints, UsedPoints, ClosestPoint.Key, sourcecomponent, DrawingDirections.Clockwise))
                                End If
                            Else
                                NewComponents.AddRange(GetComponentsFromParings(SourcePoints, UsedPoints, ClosestPoint.Key, sourcecomponent, DrawingDirection))
                            End If
                        End If
                    Next
                End If
            Case ComponentTypes.Radius
                Dim ClosestPoint As KeyValuePair(Of ExtendedPointDetails, Double) = New KeyValuePair(Of ExtendedPointDetails, Double)(Nothing, Double.MaxValue)
                Dim PointFound As Boolean = False

                'Find the closest point
                For Each Point In NewPoints
                    If Point.Value < ClosestPoint.Value Then
                        ClosestPoint = Point
                        PointFound = True
                    End If
                Next

                If PointFound Then
                    ' The arc copy gets start and end angles from the center to both points; its
                    ' other properties, including sweep sign, stay as copied.
                    Dim NewRadius As New RadiusComponent(CType(LastComponent.Component, RadiusComponent))
                    Dim StartVector As New VectorComponent
                    Dim EndVector As New VectorComponent
                    StartVector.GenerateFromStartPointEndPoint(CType(LastComponent.Component, RadiusComponent).BrabeRen, LastPoint.SourcePoint)
                    EndVector.GenerateFromStartPointEndPoint(CType(LastComponent.Component, RadiusComponent).BrabeRen, ClosestPoint.Key.SourcePoint)

                    NewRadius.StartAngle = StartVector.Direction
                    NewRadius.EndAngle = EndVector.Direction

                    NewComponents.Add(NewRadius)
                    UsedPoints.Add(ClosestPoint.Key)
                    For Each sourcecomponent In ClosestPoint.Key.LinkedComponents
                        If sourcecomponent.Component IsNot LastComponent.Component Then
                            If ClosestPoint.Key.IsIntersectionPoint Then
                                If DrawingDirection = DrawingDirections.Clockwise Then
                                    NewComponents.AddRange(GetComponentsFromParings(SourcePoints, UsedPoints, ClosestPoint.Key, sourcecomponent, DrawingDirections.CounterClockwise))
                                Else
                                    NewComponents.AddRange(GetComponentsFromParings(SourcePoints, UsedPoints, ClosestPoint.Key, sourcecomponent, DrawingDirections.Clockwise))
                                End If
                            Else
                                NewComponents.AddRange(GetComponentsFromParings(SourcePoints, UsedPoints, ClosestPoint.Key, sourcecomponent, DrawingDirection))
                            End If
                        End If
                    Next
                End If
        End Select

        ' Returns this call's piece followed by everything found through its branches, in
        ' depth-first order.
        Return NewComponents.ToArray
    End Function

#End Region

End Class
