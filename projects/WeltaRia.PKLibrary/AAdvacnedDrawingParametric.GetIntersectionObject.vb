Imports WeltaRia.PKLibrary.ClassLibraryFunctions
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports WeltaRia.PKLibrary.SharedLibrary.DrawingHelpers
Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits WeltaRia.ASerializableADP
    Implements IAdvancedDrawingParametric, System.ComponentModel.INotifyPropertyChanged


    ''' <summary>
    ''' REturns a new parametric objevt baed on this objects components and the compar parametric 
    ''' </summary>
    ''' <param name="CompareParametric"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetIntersectionObject(ByVal CompareParametric As AAdvacnedDrawingParametric) As AAdvacnedDrawingParametric

        '  Create the new parametric object based on the parent source object
        Dim ExpandingObj As AAdvacnedDrawingParametric
        ' The clone carries this object's other settings. Shape is reset because the overlap is a
        ' general outline.
        ExpandingObj = Me.Clone
        ExpandingObj.Shape = ExtendedShapes.NotSpecified
        ExpandingObj.Components.Clear()

        ' Loop through the source objects components and add any portions of components and ufo points found in source
        For Each Comp As IComponent In Components

            ' Create tmep working component objects
            Dim CompPoints As New List(Of PointD)


            ' A non-zero winding number against the compare shape's points means the start or end
            ' point lies inside that shape, so only endpoints inside the overlap seed the piece
            ' list.
            Dim SourceWN As Integer = GetWindingNumber(Comp.StartPoint, CompareParametric.GetAllPoints.ToArray)
            Dim CompWN As Integer = GetWindingNumber(Comp.EndPoint, CompareParametric.GetAllPoints.ToArray)
            If SourceWN <> 0 Then
                CompPoints.Add(Comp.StartPoint)
            End If

            ' Add the intersection points to the list if not a duplicate
            For Each CurrentPoint In Comp.GetIntersectionPoints(CompareParametric.Components.ToArray)
                '       Add the component intersection points if not duplicate 
                If Not ((Math.Abs(CurrentPoint.X - Comp.StartPoint.X) < 0.001 And Math.Abs(CurrentPoint.Y - Comp.StartPoint.Y) < 0.001) And SourceWN <> 0) And Not ((Math.Abs(CurrentPoint.X - Comp.EndPoint.X) < 0.001 And Math.Abs(CurrentPoint.Y - Comp.EndPoint.Y) < 0.001) And CompWN <> 0) Then

                    ' go through the current point list and check for duplicates
                    Dim PointFound As Boolean = False
                    ' Points within 0.001 on both axes count as the same point, so (1.0, 2.0) and
                    ' (1.0005, 2.0009) match.
                    For Each AddedPoint In CompPoints
                        If Math.Abs(CurrentPoint.X - AddedPoint.X) < 0.001 And Math.Abs(CurrentPoint.Y - AddedPoint.Y) < 0.001 Then
                            ' if point already exists, update the flag
                            PointFound = True
                            Exit For
                        End If
                    Next
                    ' If point not found in the list, add it to the list
                    If PointFound = False Then
                        CompPoints.Add(CurrentPoint)
                    End If
                End If

            Next

            If CompWN <> 0 Then
                ' Add the end point of the component if the winding number is not 0
                CompPoints.Add(Comp.EndPoint)
            End If

            ' Add the source object tot eh exapnding object 
            Select Case Comp.ComponentType

                Case ComponentTypes.Line

                    ' Each pair of consecutive kept points becomes one line piece, so 3 points
                    ' give 2 pieces. With fewer than 2 points the loop does not run.
                    For CurrentIndex = 0 To CompPoints.Count - 2

                        ' line componet type 
                        Dim TempComp As New LineComponent(Comp)
                        TempComp.StartPoint = CompPoints(CurrentIndex)
                        TempComp.EndPoint = CompPoints(CurrentIndex + 1)

                        ' verify the new compoenet is not already in the new objec
                        Dim ComponentCanBeAdded As Boolean = True
                        ' This test uses exact equality, not the 0.001 tolerance, so only truly
                        ' coincident endpoints are rejected here.
                        If (TempComp.StartPoint.X = TempComp.EndPoint.X And TempComp.StartPoint.Y = TempComp.EndPoint.Y) Then
                            ' component of 0 length is not valid  ,2/5/2014
                            ComponentCanBeAdded = False
                        End If
                        For Each AddedComp In ExpandingObj.Components
                            ' A piece matching an existing one in either direction within 0.001 is
                            ' dropped. An edge shared by both shapes reaches this test once from
                            ' each loop and must be added only once.
                            If (Math.Abs(TempComp.StartPoint.X - AddedComp.StartPoint.X) < 0.001 And Math.Abs(TempComp.StartPoint.Y - AddedComp.StartPoint.Y) < 0.001 AndAlso (Math.Abs(TempComp.EndPoint.X - AddedComp.EndPoint.X) < 0.001 And Math.Abs(TempComp.EndPoint.Y - AddedComp.EndPoint.Y) < 0.001)) OrElse (Math.Abs(TempComp.StartPoint.X - AddedComp.EndPoint.X) < 0.001 And Math.Abs(TempComp.StartPoint.Y - AddedComp.EndPoint.Y) < 0.001 AndAlso (Math.Abs(TempComp.EndPoint.X - AddedComp.StartPoint.X) < 0.001 And Math.Abs(TempComp.EndPoint.Y - AddedComp.StartPoint.Y) < 0.001)) Then


                                ' compoenet already exists
                                ComponentCanBeAdded = False
                                Exit For

                            End If
                        Next

                        ' if this point has not already been added, add it 
                        If ComponentCanBeAdded Then
                            ExpandingObj.Components.Add(TempComp)
                        End If


                    Next

                Case ComponentTypes.Radius

                    ' An arc needs at least two kept points to define its start and end.
                    If CompPoints.Count >= 2 Then




                        ' radius componet type 
                        Dim TempComp As New RadiusComponent(Comp)


                        ' reassign the points to ensure clockwise order
                        CompPoints = MathHelpers.GetSortedPointsClockwise(TempComp.BrabeRen, CompPoints.ToArray).ToList


                        TempComp.CalculateFromStartPointEndPointRadius(CompPoints(0), CompPoints(CompPoints.Count - 1), TempComp.Radius)
                        ' The arc is rebuilt from the first and last clockwise-sorted points. When
                        ' the source sweep is positive, start and end are swapped to keep the
                        ' source direction.
                        If DirectCast(Comp, RadiusComponent).SweepAngle > 0 Then
                            ' if the source sweep angle is positive invert end and start angles
                            Dim TempAngle As Double = TempComp.StartAngle
                            TempComp.StartAngle = TempComp.EndAngle
                            TempComp.EndAngle = TempAngle

                            ' if the sign of the sweep angle changes, adjust the angles accordingly
                            If TempComp.SweepAngle < 0 Then
                                ' Angles within 0.0001 of 0 or 2π point the same way. After the
                                ' swap, a start of 0 is stored as 2π and an end of 2π is stored as
                                ' 0.
                                If Math.Abs(TempComp.StartAngle) < 0.0001 Then
                                    TempComp.StartAngle = 2 * Math.PI
                                End If
                                If Math.Abs(TempComp.EndAngle - 2 * Math.PI) < 0.0001 Then
                                    TempComp.EndAngle = 0
                                End If
                            Else

                                If Math.Abs(TempComp.StartAngle) < 0.0001 Then
                                    TempComp.StartAngle = 2 * Math.PI
                                End If
                                If Math.Abs(TempComp.EndAngle - 2 * Math.PI) < 0.0001 Then
                                    TempComp.EndAngle = 0
                                End If
                            End If
                        Else
                            If TempComp.SweepAngle > 0 Then
                                ' Without a swap the rule runs the other way: a start of 2π
                                ' becomes 0 and an end of 0 becomes 2π.
                                If Math.Abs(TempComp.StartAngle - 2 * Math.PI) < 0.0001 Then
                                    TempComp.StartAngle = 0
                                End If
                                If Math.Abs(TempComp.EndAngle) < 0.0001 Then
                                    TempComp.EndAngle = 2 * Math.PI
                                End If
                            Else
                                If Math.Abs(TempComp.EndAngle) < 0.0001 Then
                                    TempComp.EndAngle = 2 * Math.PI
                                End If
                                If Math.Abs(TempComp.StartAngle - 2 * Math.PI) < 0.0001 Then
                                    TempComp.StartAngle = 0
                                End If
                            End If
                        End If


                        ExpandingObj.Components.Add(TempComp)

                    End If

            End Select

        Next

        ' Loop through the compare (subtracting) objects components and add any portions of components and ufo points found in subtracting object to the main object
        For Each Comp As IComponent In CompareParametric.Components

            ' Create tmep working component objects
            Dim CompPoints As New List(Of PointD)


            ' This is the mirror pass: the compare shape's components are kept where their
            ' endpoints lie inside this shape.
            Dim SourceWN As Integer = GetWindingNumber(Comp.StartPoint, GetAllPoints.ToArray)
            Dim CompWN As Integer = GetWindingNumber(Comp.EndPoint, GetAllPoints.ToArray)
            If SourceWN <> 0 Then
                CompPoints.Add(Comp.StartPoint)
            End If

            ' Add the intersection points to the list if not a duplicate
            For Each CurrentPoint In Comp.GetIntersectionPoints(Components.ToArray)
                '       Add the component intersection points if not duplicate 
                If Not ((Math.Abs(CurrentPoint.X - Comp.StartPoint.X) < 0.001 And Math.Abs(CurrentPoint.Y - Comp.StartPoint.Y) < 0.001) And SourceWN <> 0) And Not ((Math.Abs(CurrentPoint.X - Comp.EndPoint.X) < 0.001 And Math.Abs(CurrentPoint.Y - Comp.EndPoint.Y) < 0.001) And CompWN <> 0) Then
                    ' go through the current point list and check for duplicates
                    Dim PointFound As Boolean = False
                    For Each AddedPoint In CompPoints
                        If Math.Abs(CurrentPoint.X - AddedPoint.X) < 0.001 And Math.Abs(CurrentPoint.Y - AddedPoint.Y) < 0.001 Then
                            ' if point already exists, update the flag
                            PointFound = True
                            Exit For
                        End If
                    Next
                    ' If point not found in the list, add it to the list
                    If PointFound = False Then
                        CompPoints.Add(CurrentPoint)
                    End If
                End If

            Next

            If CompWN <> 0 Then
                ' Add the end point of the component if the winding number is not 0
                CompPoints.Add(Comp.EndPoint)
            End If

            ' Add the source object tot eh exapnding object 
            Select Case Comp.ComponentType

                Case ComponentTypes.Line

                    For CurrentIndex = 0 To CompPoints.Count - 2

                        ' line componet type 
                        Dim TempComp As New LineComponent(Comp)
                        TempComp.StartPoint = CompPoints(CurrentIndex)
                        TempComp.EndPoint = CompPoints(CurrentIndex + 1)

                        ' verify the new compoenet is not already in the new objec
                        Dim ComponentCanBeAdded As Boolean = True
                        If (TempComp.StartPoint.X = TempComp.EndPoint.X And TempComp.StartPoint.Y = TempComp.EndPoint.Y) Then
                            ' component of 0 length is not valid  ,2/5/2014
                            ComponentCanBeAdded = False
                        End If
                        For Each AddedComp In ExpandingObj.Components
                            If (Math.Abs(TempComp.StartPoint.X - AddedComp.StartPoint.X) < 0.001 And Math.Abs(TempComp.StartPoint.Y - AddedComp.StartPoint.Y) < 0.001 AndAlso (Math.Abs(TempComp.EndPoint.X - AddedComp.EndPoint.X) < 0.001 And Math.Abs(TempComp.EndPoint.Y - AddedComp.EndPoint.Y) < 0.001)) OrElse (Math.Abs(TempComp.StartPoint.X - AddedComp.EndPoint.X) < 0.001 And Math.Abs(TempComp.StartPoint.Y - AddedComp.EndPoint.Y) < 0.001 AndAlso (Math.Abs(TempComp.EndPoint.X - AddedComp.StartPoint.X) < 0.001 And Math.Abs(TempComp.EndPoint.Y - AddedComp.StartPoint.Y) < 0.001)) Then

                                ' compoenet already exists
                                ComponentCanBeAdded = False
                                Exit For

                            End If
                        Next

                        ' if this point has not already been added, add it 
                        If ComponentCanBeAdded Then
                            ExpandingObj.Components.Add(TempComp)
                        End If

                    Next

                Case ComponentTypes.Radius

                    If CompPoints.Count >= 2 Then

                        ' radius componet type 
                        Dim TempComp As New RadiusComponent(Comp)

                        ' reassign the points to ensure clockwise order
                        CompPoints = MathHelpers.GetSortedPointsClockwise(TempComp.BrabeRen, CompPoints.ToArray).ToList


                        TempComp.CalculateFromStartPointEndPointRadius(CompPoints(0), CompPoints(CompPoints.Count - 1), TempComp.Radius)
                        If DirectCast(Comp, RadiusComponent).SweepAngle > 0 Then
                            ' if the source sweep angle is positive invert end and start angles
                            Dim TempAngle As Double = TempComp.StartAngle
                            TempComp.StartAngle = TempComp.EndAngle
                            TempComp.EndAngle = TempAngle

                            ' if the sign of the sweep angle changes, adjust the angles accordingly
                            If TempComp.SweepAngle < 0 Then
                                If Math.Abs(TempComp.StartAngle) < 0.0001 Then
                                    TempComp.StartAngle = 2 * Math.PI
                                End If
                                If Math.Abs(TempComp.EndAngle - 2 * Math.PI) < 0.0001 Then
                                    TempComp.EndAngle = 0
                                End If
                            Else

                                If Math.Abs(TempComp.StartAngle) < 0.0001 Then
                                    TempComp.StartAngle = 2 * Math.PI
                                End If
                                If Math.Abs(TempComp.EndAngle - 2 * Math.PI) < 0.0001 Then
                                    TempComp.EndAngle = 0
                                End If
                            End If
                        Else
                            If TempComp.SweepAngle > 0 Then
                                If Math.Abs(TempComp.StartAngle - 2 * Math.PI) < 0.0001 Then
                                    TempComp.StartAngle = 0
                                End If
                                If Math.Abs(TempComp.EndAngle) < 0.0001 Then
                                    TempComp.EndAngle = 2 * Math.PI
                                End If
                            Else
                                If Math.Abs(TempComp.EndAngle) < 0.0001 Then
                                    TempComp.EndAngle = 2 * Math.PI
                                End If
                                If Math.Abs(TempComp.StartAngle - 2 * Math.PI) < 0.0001 Then
                                    TempComp.StartAngle = 0
                                End If
                            End If
                        End If


                        ExpandingObj.Components.Add(TempComp)

                    End If

            End Select

        Next

        ' reoslve resister geometry
        ' Do not need to add lines, nor check for additonal gemoetry as this has already been checked and is detetmined simply by whether there are any remaining componets 
        If ExpandingObj.Components.Count > 0 Then
            ' The result is sorted before locations are assigned and properties are recalculated.
            ExpandingObj.SortComponentsClockwise()
            AssignGenericComponentLocations(ExpandingObj.Components.ToArray)
            ExpandingObj.RecalcuatePropertiesFromComponents()
            ' When nothing overlaps, this returns Nothing, unlike GetCarvedObject, which returns
            ' an empty clone.
            Return ExpandingObj
        Else
            ' object contains no componets 
            Return Nothing
        End If

    End Function

    Public Function GetCarvedObject(ByVal ParamArray CompairParametrics As AAdvacnedDrawingParametric()) As AAdvacnedDrawingParametric


        Dim CarvedObject As AAdvacnedDrawingParametric = Me.Clone
        For Each item In CompairParametrics
            ' A single shape binds to the one-shape overload rather than this ParamArray form, so
            ' this call does not recurse.
            CarvedObject.CopyFromExisting(CarvedObject.GetCarvedObject(item))
        Next
        Return CarvedObject

    End Function
    ''' <summary>
    ''' Returns a new parametric objevt baed on this objects components subtrated by the compar parametric 
    ''' </summary>
    ''' <param name="CompairParametric"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCarvedObject(ByVal CompairParametric As AAdvacnedDrawingParametric) As AAdvacnedDrawingParametric


        '  Create the new parametric object based on the parent source object
        Dim NewParametric As AAdvacnedDrawingParametric
        ' Unlike GetIntersectionObject, Shape is kept from this object.
        NewParametric = Me.Clone
        NewParametric.Components.Clear()

        ' Source and carving vertices go into separate lists. Intersection points go into the
        ' third list only when they match no vertex of either shape.
        Dim SourceComponentPoints As New List(Of ExtendedPointDetails)
        Dim CarvingComponentPoints As New List(Of ExtendedPointDetails)
        Dim IntersectionComponentPoints As New List(Of ExtendedPointDetails)

        ' Verticists
        Dim ADDV2 As New List(Of ExtendedPointDetails)

        ' create temp lists of source object points
        For Each SPoint As PointD In GetAllVerticies()

            ' check to see if component point is already in the list 
            Dim UniqueComponentFound As Boolean = False
            For Each AddedPoint In SourceComponentPoints
                If Math.Abs(SPoint.X - AddedPoint.SourcePoint.X) < 0.001 And Math.Abs(SPoint.Y - AddedPoint.SourcePoint.Y) < 0.001 Then
                    ' duplicate point found
                    UniqueComponentFound = True
                    Exit For
                End If
            Next


            ' if point is unique, create point and add to list 
            If Not UniqueComponentFound Then
                Dim TempPoint As New ExtendedPointDetails(SPoint)

                For Each SourceComponents In Components
                    If SourceComponents.IsPointOnLine(TempPoint.SourcePoint) Then
                        ' Each point is linked to every component it lies on, so a corner gets two
                        ' links. These links are what rebuild the outline later.
                        TempPoint.LinkedComponents.Add(New PolygonComponentParing(Me, SourceComponents))
                    End If
                Next

                TempPoint.IsVertex = True
                SourceComponentPoints.Add(TempPoint)


            End If

        Next

        ' create temp lists of carving object points
        For Each SPoint As PointD In CompairParametric.GetAllVerticies

            ' Check to see if the point is already in the list 
            Dim UniqueComponentFound As Boolean = False
            For Each AddedPoint In CarvingComponentPoints
                If Math.Abs(SPoint.X - AddedPoint.SourcePoint.X) < 0.001 And Math.Abs(SPoint.Y - AddedPoint.SourcePoint.Y) < 0.001 Then
                    ' duplicate point found
                    UniqueComponentFound = True
                    Exit For
                End If
            Next


            ' Create point
            If UniqueComponentFound = False Then
                ' if point is unique, create point and add to list 
                Dim TempPoint As New ExtendedPointDetails(SPoint)

                For Each CarvingComponents In CompairParametric.Components
                    If CarvingComponents.IsPointOnLine(TempPoint.SourcePoint) Then
                        TempPoint.LinkedComponents.Add(New PolygonComponentParing(CompairParametric, CarvingComponents))
                    End If
                Next

                TempPoint.IsVertex = True
                ' IsForeignPoint marks vertices that belong to the carving shape.
                TempPoint.IsForeignPoint = True
                CarvingComponentPoints.Add(TempPoint)

            End If

        Next


        ' Evaluate the intersections 
        Dim AllIntersectingPoints As List(Of PointD) = GetIntersectionPoints(CompairParametric)

        'add componetns to each array if there are intersections 
        If AllIntersectingPoints.Count > 0 Then

            ' First go through the individual points (excljunction points) and add the intersection points to the component poitns 
            For Each IPoint As PointD In AllIntersectingPoints

                ' Declare  flags and trackers

                ' unique intersection 
                Dim UniqueIntersectionFound As Boolean = False

                ' tracks if matching inersection is found
                Dim IntersectionPointFound As Boolean = False
                Dim IntersectionPointList As List(Of ExtendedPointDetails) = Nothing
                Dim IntersectionPointIndex As Integer = 0
                Dim CarvingPointList As List(Of ExtendedPointDetails) = Nothing
                Dim CarvingPointIndex As Integer = 0


                ' First check for unique intercetion point
                For Each IntersectionPPD In IntersectionComponentPoints

                    ' UniqueIntersectionFound is set when this point was already recorded as an
                    ' intersection, and the whole point is then skipped.
                    If Math.Abs(IPoint.X - IntersectionPPD.SourcePoint.X) < 0.001 And Math.Abs(IPoint.Y - IntersectionPPD.SourcePoint.Y) < 0.001 Then
                        ' existing intersection point found stop
                        UniqueIntersectionFound = True
                        Exit For
                    End If

                Next

                ' then check for source point
                For Each SPPD In SourceComponentPoints
                    ' One intersection may match a source vertex and a carving vertex at once, and
                    ' both are updated.
                    If Math.Abs(IPoint.X - SPPD.SourcePoint.X) < 0.001 And Math.Abs(IPoint.Y - SPPD.SourcePoint.Y) < 0.001 Then
                        IntersectionPointFound = True
                        IntersectionPointList = SourceComponentPoints
                        IntersectionPointIndex = IntersectionPointList.IndexOf(SPPD)
                        Exit For
                    End If
                Next

                ' then check for carving point
                For Each CarvPPD In CarvingComponentPoints
                    If Math.Abs(IPoint.X - CarvPPD.SourcePoint.X) < 0.001 And Math.Abs(IPoint.Y - CarvPPD.SourcePoint.Y) < 0.001 Then
                        IntersectionPointFound = True
                        CarvingPointList = CarvingComponentPoints
                        CarvingPointIndex = CarvingPointList.IndexOf(CarvPPD)
                        Exit For
                    End If
                Next

                ' IF not found in source or carving list add as new point
                If UniqueIntersectionFound = False Then
                    If IntersectionPointFound = False Then
                        ' A new intersection point is linked to the components of both shapes that
                        ' pass through it.
                        Dim TempPoint As New ExtendedPointDetails(IPoint)

                        For Each SourceComponents In Components
                            If SourceComponents.IsPointOnLine(TempPoint.SourcePoint) Then
                                TempPoint.LinkedComponents.Add(New PolygonComponentParing(Me, SourceComponents))
                            End If
                        Next
                        For Each CarvingComponents In CompairParametric.Components
                            If CarvingComponents.IsPointOnLine(TempPoint.SourcePoint) Then
                                TempPoint.LinkedComponents.Add(New PolygonComponentParing(CompairParametric, CarvingComponents))
                            End If
                        Next

                        TempPoint.IsIntersectionPoint = True
                        IntersectionComponentPoints.Add(TempPoint)

                    Else
                        ' Source or carving point, set flag and add the componet lists 

                        'if new Intersection point already exists as a source point, instead set the existing one, and add the new list of components
                        If Not IsNothing(IntersectionPointList) Then
                            Dim TempPoint As ExtendedPointDetails = IntersectionPointList(IntersectionPointIndex)
                            TempPoint.IsIntersectionPoint = True

                            For Each SourceComponents In Components
                                If SourceComponents.IsPointOnLine(TempPoint.SourcePoint) Then
                                    Dim NewPolyParing As New PolygonComponentParing(Me, SourceComponents)
                                    ' Contains relies on the pairing's own equality to avoid
                                    ' linking the same component twice.
                                    If Not TempPoint.LinkedComponents.Contains(NewPolyParing) Then
                                        TempPoint.LinkedComponents.Add(NewPolyParing)
                                    End If
                                End If
                            Next

                            For Each CarvingComponents In CompairParametric.Components
                                If CarvingComponents.IsPointOnLine(TempPoint.SourcePoint) Then
                                    Dim NewPolyParing As New PolygonComponentParing(CompairParametric, CarvingComponents)
                                    If Not TempPoint.LinkedComponents.Contains(NewPolyParing) Then
                                        TempPoint.LinkedComponents.Add(NewPolyParing)
                                    End If
                                End If
                            Next

                            ' Writing the point back keeps the change whether ExtendedPointDetails
                            ' is a class or a structure.
                            IntersectionPointList(IntersectionPointIndex) = TempPoint

                        End If

                        'if new Intersection point already exists as a carving point, instead set the existing one, and add the new list of components
                        If Not IsNothing(CarvingPointList) Then
                            Dim TempPoint As ExtendedPointDetails = CarvingPointList(CarvingPointIndex)
                            TempPoint.IsIntersectionPoint = True

                            For Each SourceComponents In Components
                                If SourceComponents.IsPointOnLine(TempPoint.SourcePoint) Then
                                    Dim NewPolyParing As New PolygonComponentParing(Me, SourceComponents)
                                    If Not TempPoint.LinkedComponents.Contains(NewPolyParing) Then
                                        TempPoint.LinkedComponents.Add(NewPolyParing)
                                    End If
                                End If
                            Next

                            For Each CarvingComponents In CompairParametric.Components
                                If CarvingComponents.IsPointOnLine(TempPoint.SourcePoint) Then
                                    Dim NewPolyParing As New PolygonComponentParing(CompairParametric, CarvingComponents)
                                    If Not TempPoint.LinkedComponents.Contains(NewPolyParing) Then
                                        TempPoint.LinkedComponents.Add(NewPolyParing)
                                    End If
                                End If
                            Next

                            CarvingPointList(CarvingPointIndex) = TempPoint

                        End If
                    End If
                End If


            Next

            ' Second adjust the each component 
            ' Original Source point me.Components 
            For Each CurrentPPD In SourceComponentPoints

                ' check items against carving object componets
                Dim PointIsOnSourceComponent As Boolean = False
                For Each CurrentComp In CompairParametric.Components
                    If CurrentComp.IsPointOnLine(CurrentPPD.SourcePoint) Then
                        PointIsOnSourceComponent = True
                        Exit For
                    End If
                Next


                ' A source vertex survives the carve when it lies on no carving component and has
                ' an even crossing number, meaning it is outside the carving shape. Points already
                ' marked as intersections are left for the intersection pass below.
                If Not PointIsOnSourceComponent And (GetCrossingNumber(CurrentPPD.SourcePoint, CompairParametric.GetAllPoints.ToArray) Mod 2) = 0 Then
                    If Not CurrentPPD.IsIntersectionPoint Then
                        ADDV2.Add(CurrentPPD)
                    End If
                End If


            Next

            'original carving points me.Components 
            For Each CurrentPPD In CarvingComponentPoints

                Dim PointIsOnSourceComponent As Boolean = False
                For Each CurrentComp In Components
                    If CurrentComp.IsPointOnLine(CurrentPPD.SourcePoint) Then
                        PointIsOnSourceComponent = True
                        Exit For
                    End If
                Next

                ' A carving vertex is kept only when it lies strictly inside this shape, judged by
                ' an odd crossing number and not lying on any source component. Otherwise it is
                ' kept only as an intersection with fewer than 4 linked components. Two edges of
                ' each shape crossing there give 4 links; a carving corner resting on one source
                ' edge gives 2 + 1 = 3 and is kept.
                If Not PointIsOnSourceComponent And (GetCrossingNumber(CurrentPPD.SourcePoint, GetAllPoints.ToArray) Mod 2) <> 0 Then
                    ADDV2.Add(CurrentPPD)
                Else
                    ' if point is an intersection point with fewer than 4 compponets attached, add it to the final result
                    If CurrentPPD.IsIntersectionPoint = True And CurrentPPD.LinkedComponents.Count < 4 Then
                        ADDV2.Add(CurrentPPD)
                    End If


                End If


            Next

            ' The intersection and carving PPD may be duplicated, so remove as neccicary 
            ' IF the intersection PPD is also found within the carving PPD list replace the carving point, and copy the componet list 
            For Each SPPD In IntersectionComponentPoints

                Dim RemoveSource As Boolean = False
                ' This placeholder is replaced when a matching carving vertex is found.
                Dim TempPoint As New ExtendedPointDetails
                For Each CPPD In CarvingComponentPoints
                    If Math.Abs(SPPD.SourcePoint.X - CPPD.SourcePoint.X) < 0.001 And Math.Abs(SPPD.SourcePoint.Y - CPPD.SourcePoint.Y) < 0.001 Then
                        RemoveSource = True
                        TempPoint = CPPD
                        Exit For
                    End If
                Next

                If RemoveSource = False Then
                    ADDV2.Add(SPPD)
                Else
                    ' List.Remove returns False and changes nothing when TempPoint was never
                    ' added. The merged point is then added once either way.
                    ADDV2.Remove(TempPoint)
                    ' Assign the complete associated componet array and add to the new list 
                    TempPoint.IsIntersectionPoint = SPPD.IsIntersectionPoint
                    For Each PolyComp As PolygonComponentParing In SPPD.LinkedComponents
                        If Not TempPoint.LinkedComponents.Contains(PolyComp) Then
                            TempPoint.LinkedComponents.Add(PolyComp)
                        End If
                    Next
                    ADDV2.Add(TempPoint)
                End If

            Next

            ' Third add the components togther and resolve the geometry  
            NewParametric.Components.AddRange(GetComponentsFromParings(ADDV2))
            If NewParametric.Components.Count > 0 Then
                ' Here locations are assigned before sorting, the reverse of
                ' GetIntersectionObject.
                AssignGenericComponentLocations(NewParametric.Components.ToArray)
                NewParametric.SortComponentsClockwise()
                NewParametric.RecalcuatePropertiesFromComponents()
            End If

        End If

        ' When the shapes have no intersection points, the clone is returned with no components,
        ' not Nothing.
        Return NewParametric

    End Function


    Public Function GetFilledObject(ByVal CompairComponents As IComponent()) As AAdvacnedDrawingParametric

        ' An empty shape has no seed point, so Nothing is returned.
        If Me.Components.Count > 0 Then
            Return Me.GetFilledObject(CompairComponents, Me.Components(0).StartPoint)
        Else
            Return Nothing
        End If

    End Function

    Public Function GetFilledObject(ByVal CompairComponents As IComponent(), ByVal FillSource As PointD) As AAdvacnedDrawingParametric

        Return Me.GetFilledObject(CompairComponents, FillSource, True)

    End Function

    Public Function GetFilledObject(ByVal CompairComponents As IComponent(), ByVal FillSource As PointD, ByVal NonOrderedComponents As Boolean) As AAdvacnedDrawingParametric

        ' The output is a new GeneralShapeParametric, not a clone, so only AutoCalculateShape is
        ' carried over from this object.
        Dim OutputParametric As New GeneralShapeParametric
        OutputParametric.AutoCalculateShape = Me.AutoCalculateShape

        Dim ScanLine As New VectorComponent
        Dim ScanLineComponent As New LineComponent

        Dim MinDistance As Double = Double.MaxValue
        Dim ClosestPoint As New PointD
        Dim ClosestComp As IComponent = Nothing
        Dim ClosestCompArray As New List(Of IComponent)
        Dim AdjustToCentroid As Boolean = False

        ' Generate the scan line 
        ScanLine.GenerateFromMagnitudeAndDirection(9999, 0) ' dummy distance (should always find a point within 
        ' The scan ray is 9999 units long in direction 0. A boundary farther than that from
        ' FillSource is never hit.
        ScanLineComponent.StartPoint = FillSource
        ScanLineComponent.EndPoint = ScanLine.GetDestinationPoint(ScanLineComponent.StartPoint)

        ' Find a valid component from the fill source 
        For Each Comp In CompairComponents

            ' Test a component to determine if it can be a possible candidate 
            Dim ComponentIsValidCandidate As Boolean = True

            ' check to see if the component is parallel to scan line 
            If ScanLineComponent.IsPointOnLine(Comp.StartPoint) And ScanLineComponent.IsPointOnLine(Comp.EndPoint) And Not (Math.Abs(Comp.StartPoint.X - Comp.EndPoint.X) < 0.001 And Math.Abs(Comp.StartPoint.Y - Comp.EndPoint.Y) < 0.001) Then
                ' A component lying along the scan line meets it over a stretch rather than at a
                ' point, so it cannot give a single nearest hit. Zero-length components are not
                ' excluded by this test.
                ComponentIsValidCandidate = False
            End If

            ' if Componet is valid Candidate, find and assign the intersectionpoint
            If ComponentIsValidCandidate Then

                ' Find the closes point 
                For Each IPoint In ScanLineComponent.GetIntersectionPoints(Comp)

                    'verify the intersection point is not same as the start point of the scan line 
                    Dim LineComp As New VectorComponent
                    LineComp.GenerateFromStartPointEndPoint(FillSource, IPoint)
                    ' Hits within 0.001 of FillSource are ignored. The default seed is the first
                    ' component's start point, which lies on the boundary itself, so the nearest
                    ' hit must be a different point.
                    If Not Math.Abs(LineComp.Magnitude - 0) < 0.001 Then
                        ' track the closest intersection 
                        If Math.Abs(LineComp.Magnitude - MinDistance) < 0.001 Then
                            ClosestCompArray.Add(Comp)
                        ElseIf LineComp.Magnitude < MinDistance Then
                            MinDistance = LineComp.Magnitude
                            ClosestPoint = IPoint
                            ClosestComp = Comp

                            ClosestCompArray.Clear()
                            ClosestCompArray.Add(Comp)
                        End If
                    End If
                Next

            End If

        Next

        ' Need to add case for multiple lines of the same distance (on same point ie corners 
        If ClosestCompArray.Count > 1 Then

            ' Ties are broken by the largest direction of the component's start-to-end vector.
            ' Starting from Double.MinValue lets the first candidate always win the first
            ' comparison.
            Dim ClosestDirection As Double = Double.MinValue

            For Each CCA In ClosestCompArray
                Dim CCPolyComp As New VectorComponent
                CCPolyComp.GenerateFromStartPointEndPoint(CCA.StartPoint, CCA.EndPoint)
                If CCPolyComp.Direction > ClosestDirection Then
                    ClosestDirection = CCPolyComp.Direction
                    ClosestComp = CCA
                End If
            Next

        End If

        ' Run the outer boundry function 
        If Not IsNothing(ClosestPoint) And Not IsNothing(ClosestComp) Then

            Dim ClosVector As New VectorComponent
            ClosVector.GenerateFromStartPointEndPoint(ClosestComp.StartPoint, ClosestComp.EndPoint)
            ' AdjustToCentroid is always True when tracing starts from here.
            AdjustToCentroid = True


            ' ClosestPoint is passed as both the start and the end of the trace, so the outline is
            ' walked from the hit point until it returns to that point.
            OutputParametric.Components.AddRange(GetComponentsFromOuterCalculationV2(CompairComponents, ClosestPoint, ClosestPoint, ClosestComp, AdjustToCentroid, False, 0))

        End If



        ' Calculate the new componetns and paramtric data and return 
        If OutputParametric.Components.Count > 0 Then
            ' Simplifying comes after sorting and before locations and properties are
            ' recalculated.
            OutputParametric.SortComponentsClockwise()
            OutputParametric.SimplifyComponents()
            AssignGenericComponentLocations(OutputParametric.Components.ToArray)
            OutputParametric.RecalcuatePropertiesFromComponents()
        End If

        ' The result is never Nothing. When no boundary was hit, it has no components.
        Return OutputParametric

    End Function

End Class
