' Builds offset copies of a shape's outline as new GeneralShapeParametric objects.
' GenerateUniformOffsetShape moves every component endpoint a fixed distance along the line toward
' a given point. GenerateOffsetShape works in two passes: it first shifts each line sideways by
' the offset for its location and stretches it far past both ends, and it changes each arc's
' radius and opens it to a full circle. It then trims each piece back to where it crosses its
' neighbours in list order, treating the list as a closed loop. The result is sorted clockwise,
' given generic locations, recalculated, and tagged with the offset settings used.
#Region " Imports "

Imports WeltaRia.PKLibrary.ParadigmCAD
Imports System.Xml.XPath
Imports System.ComponentModel
Imports System.ComponentModel.Design.ObjectSelectorEditor
Imports System.Drawing.Design
Imports WeltaRia.PKLibrary.SharedLibrary

#End Region
Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements IAdvancedDrawingParametric


    ''' <summary>
    ''' Generates an offset shape based on the original shape
    ''' </summary>
    ''' <param name="Offset">The offset to apply</param>
    Public Function GenerateUniformOffsetShape(ByVal Offset As Double, ByVal OriginPoint As PointD) As GeneralShapeParametric
        'Note: Function not yet debugged
        Dim GScreated As New GeneralShapeParametric
        ' The copy brings over the source's settings along with its components, so the list is
        ' cleared and rebuilt below from offset copies in the same order.
        GScreated.CopyFromExisting(Me)

        GScreated.Components.Clear()
        ' Any component whose type is not Radius is cast to LineComponent, so a component that is
        ' neither kind makes the cast throw an InvalidCastException.
        For Each C As IComponent In Components
            ' One vector is regenerated for each endpoint; only its direction toward OriginPoint
            ' and its forced length Offset matter.
            Dim NewBaseComponent As New VectorComponent
            Dim NewComponent As IComponent
            Select Case C.ComponentType
                Case ComponentTypes.Radius
                    NewComponent = New RadiusComponent(CType(C, RadiusComponent))
                Case Else
                    NewComponent = New LineComponent(CType(C, LineComponent))
            End Select
            ' Each endpoint moves Offset units along the line toward OriginPoint. For example, a
            ' start at (0,0) with OriginPoint (10,0) and Offset 2 gives a vector along +X of
            ' length 2, so the new start is (2,0). A negative Offset moves the point away.
            NewBaseComponent.GenerateFromStartPointEndPoint(C.StartPoint, OriginPoint)
            NewBaseComponent.Magnitude = Offset
            NewComponent.StartPoint = NewBaseComponent.GetDestinationPoint(C.StartPoint)
            NewBaseComponent.GenerateFromStartPointEndPoint(C.EndPoint, OriginPoint)
            NewBaseComponent.Magnitude = Offset
            NewComponent.EndPoint = NewBaseComponent.GetDestinationPoint(C.EndPoint)
            GScreated.Components.Add(NewComponent)
        Next
        ' Recalculated after the component list is replaced, so derived properties describe the
        ' moved outline rather than the copied one.
        GScreated.RecalcuatePropertiesFromComponents()
        ' A single uniform value is recorded as the same offset on all four sides.
        GScreated.AssignedOffsetSettings = New OffsetSettings(Offset, Offset, Offset, Offset)
        Return GScreated

    End Function
    ''' <summary>
    ''' Generates a generic shape that is the components of the shape offset
    ''' </summary>
    Public Function GenerateOffsetShape(ByVal OS As OffsetSettings) As GeneralShapeParametric
        ' Passes True, so the returned shape records OS as its assigned offsets.
        Return GenerateOffsetShape(OS, True)
    End Function
    ''' <summary>
    ''' Generates a generic shape that is the components of the shape offset
    ''' </summary>
    Public Function GenerateOffsetShape(ByVal OS As OffsetSettings, ByVal UpdateAssignedOffsets As Boolean) As GeneralShapeParametric
        'The following is taken from older clsShapeData.vb

        Dim GScreated As New GeneralShapeParametric
        GScreated.CopyFromExisting(Me)
        ' The copied shape type is reset because the rebuilt outline is no longer that shape;
        ' components are rebuilt from scratch below.
        GScreated.Shape = ExtendedShapes.NotSpecified
        GScreated.Components.Clear()

        ' Holds the stretched lines and full-circle arcs in the same order as Components. The
        ' second pass finds each piece's neighbours by position in this list, so the order must
        ' match the outline.
        Dim NewComponentsWithoutCompensation As New List(Of IComponent)
        ' Keys are the stretched or opened component objects themselves, the same references added
        ' to the list above. Values are copies taken after the sideways shift or radius change but
        ' before stretching or opening, so the second pass can see the real extent of each offset
        ' piece.
        Dim OriginalVCToNewVC As New Dictionary(Of IComponent, IComponent)

        ' Filled with the midpoint computed for each new component during the first pass, keyed by
        ' that component.
        Dim RadiusBrabeRen As New Dictionary(Of IComponent, PointD)
        ' Record the arc's start and end angles from before it is opened to a full circle, keyed
        ' by the opened arc.
        Dim RadiusOrigStartAngle As New Dictionary(Of IComponent, Double)
        Dim RadiusOrigEndAngle As New Dictionary(Of IComponent, Double)

        ' Turned off when the settings are empty or there are no components. Either way the result
        ' still goes through the sorting, recalculation and tagging at the end.
        Dim ExecuteCode As Boolean = True

        ' With empty settings the outline is copied unchanged. Only Line and Radius components are
        ' copied; any other type is left out.
        If OS = OffsetSettings.EmptyOffsetSettings Then
            For Each C As IComponent In Components
                Select Case C.ComponentType
                    Case ComponentTypes.Line
                        GScreated.Components.Add(New LineComponent(CType(C, LineComponent)))
                    Case ComponentTypes.Radius
                        GScreated.Components.Add(New RadiusComponent(CType(C, RadiusComponent)))
                End Select
            Next
            ExecuteCode = False
        End If

        If Components.Count <= 0 Then
            ExecuteCode = False

        End If
        If ExecuteCode Then
            For Each C As IComponent In Components
                ' Stays Nothing for component types other than Line and Radius, so those are left
                ' out of both passes.
                Dim NewComponent As IComponent = Nothing
                Dim MidPointOfLineComponent As PointD
                Select Case C.ComponentType
                    Case ComponentTypes.Line
                        Dim Line As New LineComponent(CType(C, LineComponent))
                        Dim VC As New VectorComponent

                        'Translate the points parallel to the offsets
                        VC.GenerateFromStartPointEndPoint(Line.StartPoint, Line.EndPoint)
                        ' The shift is perpendicular to the line: the line's own direction turned
                        ' back by a quarter turn, so its side follows the line's drawing
                        ' direction. The location picks which side's offset sets the length. For a
                        ' location not listed here, VC still holds the line's own vector, so both
                        ' ends move one full line length along the line.
                        Select Case C.ComponentLocation
                            Case ComponentLocations.Head, ComponentLocations.LeftHead, ComponentLocations.RightHead
                                VC.GenerateFromMagnitudeAndDirection(OS.TopOffset, VC.Direction - Math.PI / 2)
                            Case ComponentLocations.Sill, ComponentLocations.LeftSill, ComponentLocations.RightSill
                                VC.GenerateFromMagnitudeAndDirection(OS.BottomOffset, VC.Direction - Math.PI / 2)
                            Case ComponentLocations.LeftSide
                                VC.GenerateFromMagnitudeAndDirection(OS.LeftSideOffset, VC.Direction - Math.PI / 2)
                            Case ComponentLocations.RightSide
                                VC.GenerateFromMagnitudeAndDirection(OS.RightSideOffset, VC.Direction - Math.PI / 2)
                        End Select
                        Line.StartPoint = VC.GetDestinationPoint(Line.StartPoint)
                        Line.EndPoint = VC.GetDestinationPoint(Line.EndPoint)
                        ' Snapshot of the shifted but not yet stretched segment, used later for
                        ' comparisons against the real segment.
                        OriginalVCToNewVC.Add(Line, New LineComponent(Line))

                        'Define the middle point of the given line component
                        Dim tempVector As New VectorComponent
                        ' Each end is pushed 1000 units outward so that the line still reaches its
                        ' neighbours' crossings after the offset has pulled the pieces apart. For
                        ' example, a 10-unit line becomes 2010 units long.
                        tempVector.GenerateFromStartPointEndPoint(Line.StartPoint, Line.EndPoint)
                        tempVector.GenerateFromMagnitudeAndDirection(1000, tempVector.Direction)
                        Line.EndPoint = tempVector.GetDestinationPoint(Line.EndPoint)
                        ' The same length pointed the opposite way moves the start backward along
                        ' the line.
                        tempVector.GenerateFromMagnitudeAndDirection(1000, tempVector.Direction + Math.PI)
                        Line.StartPoint = tempVector.GetDestinationPoint(Line.StartPoint)
                        NewComponent = Line
                        ' Half of the stretched line measured from its start. Because both ends
                        ' were extended by the same 1000 units, this is also the midpoint of the
                        ' shifted segment.
                        With New VectorComponent
                            .GenerateFromStartPointEndPoint(Line.StartPoint, Line.EndPoint)
                            .Magnitude /= 2
                            MidPointOfLineComponent = .GetDestinationPoint(Line.StartPoint)
                        End With


                    Case ComponentTypes.Radius
                        Dim R As New RadiusComponent(CType(C, RadiusComponent))
                        Select Case C.ComponentLocation
                            Case ComponentLocations.Head, ComponentLocations.LeftHead, ComponentLocations.RightHead
                                ' The sign of the sweep decides whether the offset grows or
                                ' shrinks the radius. For example, radius 20 with TopOffset 3
                                ' becomes 23 for a positive sweep and 17 for a negative one. For
                                ' an unlisted location the radius is unchanged.
                                If R.SweepAngle > 0 Then
                                    R.Radius += OS.TopOffset
                                Else
                                    R.Radius -= OS.TopOffset
                                End If
                            Case ComponentLocations.Sill, ComponentLocations.LeftSill, ComponentLocations.RightSill
                                If R.SweepAngle > 0 Then
                                    R.Radius += OS.BottomOffset
                                Else
                                    R.Radius -= OS.BottomOffset
                                End If
                            Case ComponentLocations.LeftSide
                                If R.SweepAngle > 0 Then
                                    R.Radius += OS.LeftSideOffset
                                Else
                                    R.Radius -= OS.LeftSideOffset
                                End If
                            Case ComponentLocations.RightSide
                                If R.SweepAngle > 0 Then
                                    R.Radius += OS.RightSideOffset
                                Else
                                    R.Radius -= OS.RightSideOffset
                                End If

                        End Select
                        Dim tempVector As New VectorComponent
                        ' The point at distance Radius from BrabeRen, at the angle halfway through
                        ' the sweep. For example, StartAngle 0 with SweepAngle π gives the
                        ' direction π/2.
                        tempVector.GenerateFromMagnitudeAndDirection(R.Radius, R.StartAngle + R.SweepAngle / 2)
                        MidPointOfLineComponent = tempVector.GetDestinationPoint(R.BrabeRen)
                        RadiusOrigStartAngle.Add(R, R.StartAngle)
                        RadiusOrigEndAngle.Add(R, R.EndAngle)

                        ' Snapshot of the arc with its new radius and its real angles, taken
                        ' before the arc is opened.
                        OriginalVCToNewVC.Add(R, New RadiusComponent(R))
                        ' Opening the arc to a full circle lets intersections with its neighbours
                        ' be found anywhere around it; the second pass trims it back to those
                        ' crossings.
                        R.StartAngle = 0
                        R.EndAngle = Math.PI * 2
                        NewComponent = R
                End Select
                If Not IsNothing(NewComponent) Then
                    ' List order and the dictionary key are the same object, which keeps the
                    ' neighbour lookups and the snapshot lookups tied together.
                    NewComponentsWithoutCompensation.Add(NewComponent)
                    RadiusBrabeRen.Add(NewComponent, MidPointOfLineComponent)
                End If
            Next

            ' Neighbour trimming needs at least two pieces. A lone arc is handled by the
            ' Components.Count = 1 branch below.
            If NewComponentsWithoutCompensation.Count > 1 Then
                'Cycle through the new components and adjust the sweep for
                'the radius components, adjust the major axis for the line components
                For Each VC As IComponent In NewComponentsWithoutCompensation

                    Select Case VC.ComponentType
                        Case ComponentTypes.Line
                            Dim tempVector As New VectorComponent
                            Dim PreviousComponent As IComponent = Nothing
                            Dim NextComponent As IComponent = Nothing
                            Dim PrevCompIntersectionPoints As New List(Of PointD)
                            Dim NextCompIntersectionPoints As New List(Of PointD)
                            Dim StartVertexOfLineComponent As PointD
                            Dim EndVertexOfLineComponent As PointD
                            Dim LeastDistanceToPrevComp As Double = Double.MaxValue
                            Dim LeastDistanceToNextComp As Double = Double.MaxValue
                            tempVector.GenerateFromStartPointEndPoint(VC.StartPoint, VC.EndPoint)

                            'Find the previous component where there an instersection exists
                            If NewComponentsWithoutCompensation.IndexOf(VC) = NewComponentsWithoutCompensation.Count - 1 Then
                                ' Neighbours wrap around: the last piece's next is the first, and
                                ' the first piece's previous is the last. With exactly two pieces,
                                ' the previous and next neighbours are the same component.
                                PreviousComponent = NewComponentsWithoutCompensation.Item(NewComponentsWithoutCompensation.IndexOf(VC) - 1)
                                NextComponent = NewComponentsWithoutCompensation.Item(0)
                            ElseIf NewComponentsWithoutCompensation.IndexOf(VC) = 0 Then
                                PreviousComponent = NewComponentsWithoutCompensation.Item(NewComponentsWithoutCompensation.Count - 1)
                                NextComponent = NewComponentsWithoutCompensation.Item(NewComponentsWithoutCompensation.IndexOf(VC) + 1)
                            Else
                                PreviousComponent = NewComponentsWithoutCompensation.Item(NewComponentsWithoutCompensation.IndexOf(VC) - 1)
                                NextComponent = NewComponentsWithoutCompensation.Item(NewComponentsWithoutCompensation.IndexOf(VC) + 1)
                            End If
                            ' Crossings of this stretched line with the neighbour's stretched line
                            ' or full circle.
                            PrevCompIntersectionPoints.AddRange(VC.GetIntersectionPoints(PreviousComponent))
                            NextCompIntersectionPoints.AddRange(VC.GetIntersectionPoints(NextComponent))

                            'This would be the explanation if the line intersected with a few radius components
                            Dim LowestSweptDistanceToPrevComponent As Double = Double.MinValue
                            Dim LowestSweptDistanceToNextComponent As Double = Double.MaxValue

                            ' A circle can cross the line twice, so for an arc neighbour only one
                            ' crossing is kept. Sweep distances are measured against the real
                            ' previous arc from the snapshot, values below zero are rejected, and
                            ' the crossing furthest along the arc from its start wins.
                            If PrevCompIntersectionPoints.Count > 0 And PreviousComponent.ComponentType = ComponentTypes.Radius Then
                                Dim Intersectionpoint As PointD = PointD.Empty
                                For Each PrevPoint As PointD In PrevCompIntersectionPoints
                                    Dim SweptDistanceFromStart As Double = DrawingHelpers.GetSweepDistanceFromStart(CType(OriginalVCToNewVC(PreviousComponent), RadiusComponent), PrevPoint)
                                    If SweptDistanceFromStart >= 0 And SweptDistanceFromStart > LowestSweptDistanceToPrevComponent Then
                                        LowestSweptDistanceToPrevComponent = SweptDistanceFromStart
                                        Intersectionpoint = PrevPoint
                                        DrawingHelpers.GetSweepDistanceFromStart(CType(OriginalVCToNewVC(PreviousComponent), RadiusComponent), PrevPoint)
                                    End If
                                Next
                                ' No crossing lay on the real arc, so try again against the same
                                ' sweep moved on to start at the arc's old end, reaching past its
                                ' end. If that also fails, the list is left empty.
                                If Intersectionpoint = PointD.Empty Then
                                    ' The trial window has the same sweep but begins where the
                                    ' real arc ended. For example, an arc from 0 to π/2 becomes a
                                    ' trial window from π/2 to π.
                                    Dim TempRadius As New RadiusComponent(CType(OriginalVCToNewVC(PreviousComponent), RadiusComponent))
                                    Dim SweepAngle As Double = TempRadius.SweepAngle
                                    SweepAngle = TempRadius.SweepAngle
                                    TempRadius.StartAngle = TempRadius.EndAngle
                                    TempRadius.EndAngle = TempRadius.StartAngle + SweepAngle
                                    For Each PrevPoint As PointD In PrevCompIntersectionPoints
                                        Dim SweptDistanceFromStart As Double = DrawingHelpers.GetSweepDistanceFromStart(TempRadius, PrevPoint)
                                        If SweptDistanceFromStart >= 0 And SweptDistanceFromStart > LowestSweptDistanceToPrevComponent Then
                                            LowestSweptDistanceToPrevComponent = SweptDistanceFromStart
                                            Intersectionpoint = PrevPoint
                                        End If
                                    Next
                                End If
                                ' Reduces the candidates to at most the single chosen crossing;
                                ' the list is empty when neither window matched.
                                PrevCompIntersectionPoints.Clear()
                                If Not (Intersectionpoint = PointD.Empty) Then PrevCompIntersectionPoints.Add(Intersectionpoint)
                            End If

                            ' For the next neighbour, the crossing nearest to the start of the
                            ' real arc wins, that is, the smallest non-negative sweep distance.
                            If NextCompIntersectionPoints.Count > 0 And NextComponent.ComponentType = ComponentTypes.Radius Then
                                Dim Intersectionpoint As PointD = PointD.Empty
                                For Each NextPoint As PointD In NextCompIntersectionPoints
                                    Dim SweptDistanceFromStart As Double = DrawingHelpers.GetSweepDistanceFromStart(CType(OriginalVCToNewVC(NextComponent), RadiusComponent), NextPoint)
                                    If SweptDistanceFromStart >= 0 And SweptDistanceFromStart < LowestSweptDistanceToNextComponent Then
                                        LowestSweptDistanceToNextComponent = SweptDistanceFromStart
                                        Intersectionpoint = NextPoint
                                    End If
                                Next
                                If Intersectionpoint = PointD.Empty Then
                                    Dim TempRadius As New RadiusComponent(CType(OriginalVCToNewVC(NextComponent), RadiusComponent))
                                    ' The fallback window keeps the start angle and sets the end
                                    ' one sweep back from it. For example, start π/2 with sweep
                                    ' π/2 gives end 0.
                                    TempRadius.EndAngle = TempRadius.StartAngle - TempRadius.SweepAngle
                                    For Each NextPoint As PointD In NextCompIntersectionPoints
                                        Dim SweptDistanceFromStart As Double = DrawingHelpers.GetSweepDistanceFromStart(TempRadius, NextPoint)
                                        If SweptDistanceFromStart >= 0 And SweptDistanceFromStart < LowestSweptDistanceToNextComponent Then
                                            LowestSweptDistanceToNextComponent = SweptDistanceFromStart
                                            Intersectionpoint = NextPoint
                                        End If
                                    Next
                                End If
                                NextCompIntersectionPoints.Clear()
                                If Not (Intersectionpoint = PointD.Empty) Then NextCompIntersectionPoints.Add(Intersectionpoint)
                            End If

                            'Get the closest point
                            For Each PrevPoint As PointD In PrevCompIntersectionPoints
                                ' Among the remaining candidates, the crossing closest to this
                                ' piece's midpoint becomes the vertex. This matters for line
                                ' neighbours, where several points may be returned.
                                Dim tempVector2 As New VectorComponent
                                tempVector2.GenerateFromStartPointEndPoint(VC.MidPoint, PrevPoint)

                                If tempVector2.Magnitude < LeastDistanceToPrevComp Then
                                    StartVertexOfLineComponent = PrevPoint
                                    LeastDistanceToPrevComp = tempVector2.Magnitude
                                End If
                            Next

                            For Each NextPoint As PointD In NextCompIntersectionPoints
                                Dim tempVector2 As New VectorComponent
                                tempVector2.GenerateFromStartPointEndPoint(VC.MidPoint, NextPoint)

                                If tempVector2.Magnitude < LeastDistanceToNextComp Then
                                    EndVertexOfLineComponent = NextPoint
                                    LeastDistanceToNextComp = tempVector2.Magnitude
                                End If
                            Next
                            ' The trimmed line is added only when a vertex was found at both ends;
                            ' otherwise the piece is left out of the result. The other properties
                            ' come from the copy constructor.
                            If LeastDistanceToPrevComp < Double.MaxValue And LeastDistanceToNextComp < Double.MaxValue Then
                                Dim L As New LineComponent(CType(VC, LineComponent))
                                L.StartPoint = StartVertexOfLineComponent
                                L.EndPoint = EndVertexOfLineComponent
                                GScreated.Components.Add(L)
                            End If
                        Case ComponentTypes.Radius
                            Dim tempVector As New VectorComponent
                            Dim PreviousComponent As IComponent = Nothing
                            Dim NextComponent As IComponent = Nothing
                            Dim PrevCompIntersectionPoints As New List(Of PointD)
                            Dim NextCompIntersectionPoints As New List(Of PointD)
                            tempVector.GenerateFromStartPointEndPoint(VC.StartPoint, VC.EndPoint)


                            'Find the previous component where there an instersection exists
                            If NewComponentsWithoutCompensation.IndexOf(VC) = NewComponentsWithoutCompensation.Count - 1 Then
                                PreviousComponent = NewComponentsWithoutCompensation.Item(NewComponentsWithoutCompensation.IndexOf(VC) - 1)
                                NextComponent = NewComponentsWithoutCompensation.Item(0)
                            ElseIf NewComponentsWithoutCompensation.IndexOf(VC) = 0 Then
                                PreviousComponent = NewComponentsWithoutCompensation.Item(NewComponentsWithoutCompensation.Count - 1)
                                NextComponent = NewComponentsWithoutCompensation.Item(NewComponentsWithoutCompensation.IndexOf(VC) + 1)
                            Else
                                PreviousComponent = NewComponentsWithoutCompensation.Item(NewComponentsWithoutCompensation.IndexOf(VC) - 1)
                                NextComponent = NewComponentsWithoutCompensation.Item(NewComponentsWithoutCompensation.IndexOf(VC) + 1)
                            End If
                            PrevCompIntersectionPoints.AddRange(VC.GetIntersectionPoints(PreviousComponent))
                            NextCompIntersectionPoints.AddRange(VC.GetIntersectionPoints(NextComponent))

                            ' r is the real offset arc from the snapshot, while VC is its
                            ' full-circle version; r's angles give the reference directions for
                            ' unwrapping.
                            Dim r As RadiusComponent = OriginalVCToNewVC(VC)
                            Dim TempVector2 As New VectorComponent
                            ' The AbsoluteDirection of vectors at StartAngle and EndAngle serves
                            ' as the reference angle for each end.
                            TempVector2.GenerateFromMagnitudeAndDirection(r.Radius, r.StartAngle)
                            Dim StartAngleDirection As Double = TempVector2.AbsoluteDirection
                            TempVector2.GenerateFromMagnitudeAndDirection(r.Radius, r.EndAngle)
                            Dim EndAngleDirection As Double = TempVector2.AbsoluteDirection
                            Dim NewCalculatedStartAngle As Double
                            Dim NewCalculatedEndAngle As Double

                            ' For a positive sweep, the new start is the largest unwrapped angle
                            ' of the crossings with the previous piece, and the new end is the
                            ' smallest of the crossings with the next piece.
                            If r.SweepAngle > 0 Then
                                NewCalculatedStartAngle = Double.MinValue
                                NewCalculatedEndAngle = Double.MaxValue
                                For Each p As PointD In PrevCompIntersectionPoints
                                    Dim LVC As New VectorComponent
                                    LVC.GenerateFromStartPointEndPoint(r.BrabeRen, p)
                                    Dim TempDirection As Double = LVC.Direction
                                    If r.IsHyperExtended Then
                                        ' Unwrapping with a 0.0001 tolerance: for an ordinary arc,
                                        ' a previous-side crossing at or past the end reference is
                                        ' moved back a full turn. For example, with the end at
                                        ' π/2, a crossing at 3 rad becomes 3 − 2π, about −3.28.
                                        ' Hyper-extended arcs use the opposite test.
                                        If TempDirection < EndAngleDirection - 0.0001 Then
                                            TempDirection += Math.PI * 2
                                        End If
                                    Else
                                        If TempDirection > EndAngleDirection - 0.0001 Then
                                            TempDirection -= Math.PI * 2
                                        End If
                                    End If
                                    If TempDirection > NewCalculatedStartAngle Then
                                        NewCalculatedStartAngle = TempDirection
                                    End If
                                Next

                                For Each p As PointD In NextCompIntersectionPoints
                                    Dim LVC As New VectorComponent
                                    LVC.GenerateFromStartPointEndPoint(r.BrabeRen, p)
                                    Dim TempDirection As Double = LVC.Direction
                                    If r.IsHyperExtended Then
                                        If TempDirection > StartAngleDirection + 0.0001 Then
                                            TempDirection -= Math.PI * 2
                                        End If
                                    Else
                                        ' A next-side crossing at or before the start reference is
                                        ' moved forward a full turn, so the new end lands after
                                        ' the new start.
                                        If TempDirection < StartAngleDirection + 0.0001 Then
                                            TempDirection += Math.PI * 2
                                        End If
                                    End If
                                    If TempDirection < NewCalculatedEndAngle Then
                                        NewCalculatedEndAngle = TempDirection
                                    End If
                                Next
                            Else
                                ' A negative sweep mirrors the positive case: the start takes the
                                ' smallest unwrapped previous-side angle and the end the largest
                                ' next-side angle, with the wrap tests reversed.
                                NewCalculatedStartAngle = Double.MaxValue
                                NewCalculatedEndAngle = Double.MinValue

                                For Each p As PointD In PrevCompIntersectionPoints
                                    Dim LVC As New VectorComponent
                                    LVC.GenerateFromStartPointEndPoint(r.BrabeRen, p)
                                    Dim TempDirection As Double = LVC.Direction
                                    If r.IsHyperExtended Then
                                        If TempDirection > EndAngleDirection + 0.0001 Then
                                            TempDirection -= Math.PI * 2
                                        End If
                                    Else
                                        If TempDirection < EndAngleDirection + 0.0001 Then
                                            TempDirection += Math.PI * 2
                                        End If
                                    End If
                                    If TempDirection < NewCalculatedStartAngle Then
                                        NewCalculatedStartAngle = TempDirection
                                    End If
                                Next

                                For Each p As PointD In NextCompIntersectionPoints
                                    Dim LVC As New VectorComponent
                                    LVC.GenerateFromStartPointEndPoint(r.BrabeRen, p)
                                    Dim TempDirection As Double = LVC.Direction
                                    If r.IsHyperExtended Then
                                        If TempDirection < StartAngleDirection - 0.0001 Then
                                            TempDirection += Math.PI * 2
                                        End If
                                    Else
                                        If TempDirection > StartAngleDirection - 0.0001 Then
                                            TempDirection -= Math.PI * 2
                                        End If
                                    End If
                                    If TempDirection > NewCalculatedEndAngle Then
                                        NewCalculatedEndAngle = TempDirection
                                    End If
                                Next
                            End If
                            ' Both angles must have been set by at least one crossing; if either
                            ' neighbour gave no crossing, the arc is left out of the result.
                            If NewCalculatedStartAngle > Double.MinValue And NewCalculatedStartAngle < Double.MaxValue And NewCalculatedEndAngle > Double.MinValue And NewCalculatedEndAngle < Double.MaxValue Then
                                Dim R2 As New RadiusComponent
                                ' Takes the BrabeRen and radius of the opened circle, which
                                ' already carry the offset, and adds the trimmed angles.
                                R2.BrabeRen = CType(VC, RadiusComponent).BrabeRen
                                R2.Radius = CType(VC, RadiusComponent).Radius
                                R2.StartAngle = NewCalculatedStartAngle
                                R2.EndAngle = NewCalculatedEndAngle

                                ' If the source arc was hyper-extended but the trimmed one is not,
                                ' it is replaced by the result of GenerateInverseLine.
                                If r.IsHyperExtended And R2.IsHyperExtended = False Then
                                    R2 = R2.GenerateInverseLine
                                End If
                                GScreated.Components.Add(R2)
                            End If
                    End Select
                Next
            ElseIf Components.Count = 1 Then
                Dim C As IComponent = Components.Item(0)
                Select Case C.ComponentType
                    Case ComponentTypes.Radius
                        ' A lone arc has no neighbours to trim against. Instead its radius is
                        ' reduced by the largest of the four offsets, whatever the sweep sign; for
                        ' example, offsets 1, 2, 5 and 3 reduce it by 5. A lone line gives an
                        ' empty result.
                        Dim R1 As New RadiusComponent(C)
                        'Compute the most extreme offset
                        Dim MostExtremeOffset As Double = Double.MinValue
                        If OS.TopOffset > MostExtremeOffset Then
                            MostExtremeOffset = OS.TopOffset
                        End If
                        If OS.BottomOffset > MostExtremeOffset Then
                            MostExtremeOffset = OS.BottomOffset
                        End If
                        If OS.LeftSideOffset > MostExtremeOffset Then
                            MostExtremeOffset = OS.LeftSideOffset
                        End If
                        If OS.RightSideOffset > MostExtremeOffset Then
                            MostExtremeOffset = OS.RightSideOffset
                        End If
                        R1.Radius -= MostExtremeOffset
                        GScreated.Components.Add(R1)
                End Select
            End If
        End If
        ' Components are put in clockwise order before generic locations are assigned over the
        ' array.
        GScreated.SortComponentsClockwise()
        DrawingHelpers.AssignGenericComponentLocations(GScreated.Components.ToArray)

        Dim NewOffsetSettings As New VectorComponent
        NewOffsetSettings.XComponent = OS.LeftSideOffset + 1
        NewOffsetSettings.YComponent = OS.BottomOffset + 1
        ' The vertices come from the source shape, not the new one. The array is grown by one and
        ' the first vertex is repeated at the end, closing the polygon so that the pair loops also
        ' cover the closing edge.
        Dim allVerticies As PointD() = GetAllVerticies(True, 10)
        ReDim Preserve allVerticies(allVerticies.Length)
        allVerticies(allVerticies.Length - 1) = allVerticies(0)

        ' Signed area by the shoelace formula, ½ Σ(xᵢyᵢ₊₁ − xᵢ₊₁yᵢ). For the unit square
        ' (0,0),(1,0),(1,1),(0,1), the terms are 0, 1, 1, 0, giving an area of 1.
        Dim signedArea As Double = 0
        Dim CenterX As Double = 0
        Dim CenterY As Double = 0
        For i As Integer = 0 To allVerticies.Length - 2
            signedArea += allVerticies(i).X * allVerticies(i + 1).Y - allVerticies(i + 1).X * allVerticies(i).Y
        Next
        signedArea *= 0.5
        ' Centroid X is Σ(xᵢ+xᵢ₊₁)·cross term, divided by six times the area. For the unit square
        ' this is 3/6 = 0.5. A zero area divides by zero, giving an infinite or NaN double instead
        ' of an exception.
        For i As Integer = 0 To allVerticies.Length() - 2
            CenterX += (allVerticies(i).X + allVerticies(i + 1).X) *
                (allVerticies(i).X * allVerticies(i + 1).Y - allVerticies(i + 1).X * allVerticies(i).Y)
        Next
        CenterX *= (1.0 / (6 * signedArea))
        ' Centroid Y uses the same cross terms weighted by the y sums.
        For i As Integer = 0 To allVerticies.Length() - 2
            CenterY += (allVerticies(i).Y + allVerticies(i + 1).Y) *
                (allVerticies(i).X * allVerticies(i + 1).Y - allVerticies(i + 1).X * allVerticies(i).Y)
        Next
        CenterY *= 1.0 / (6 * signedArea)



        ' Derived properties are recalculated after the component list has been rebuilt.
        GScreated.RecalcuatePropertiesFromComponents()
        ' When False, the result is tagged with default OffsetSettings instead of OS.
        If UpdateAssignedOffsets = True Then
            GScreated.AssignedOffsetSettings = OS
        Else
            GScreated.AssignedOffsetSettings = New OffsetSettings
        End If
        Return GScreated

    End Function


End Class
