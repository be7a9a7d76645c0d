' Shared drawing-geometry routines over line and arc components, PointD points and VectorComponent
' directions. They drop lines and arcs covered by others, count how many component lines each
' point lies on or beside, rebuild pieces joining pairs of points, and label components by the
' direction they run. Other routines test a point against a polygon, pick extreme points, link two
' shapes' vertices and chain arcs through a series of centre points. Every routine is Shared and
' no fields hold state between calls, so methods can be called in any order. SimplifyComponentList
' and NewGetParedComponents build new components with the copy constructors, while
' AssignGenericComponentLocations writes ComponentLocation onto the components it is given.
Partial Public Class SharedLibrary
    Inherits VSAPKLibrary

    Partial Public Class DrawingHelpers
        Inherits VSACommon

        ''' <summary>
        ''' Returns new components built from those that no other component covers. Each component
        ''' is tested against every other one in SourceComponents, so the work grows with the square
        ''' of the count. Only Line and Radius components reach the result, each built through its
        ''' copy constructor, so components of any other type are left out. An empty array gives an
        ''' empty array.
        ''' </summary>
        Public Shared Function SimplifyComponentList(ByVal SourceComponents() As IComponent) As IComponent()

            Dim SimplifiedList As New List(Of IComponent)

            For Each CurrentComponent As IComponent In SourceComponents

                ' Stays True unless another component covers this one, so a component with no
                ' other of its own type is always kept.
                Dim IncludeComponent As Boolean = True

                For Each SimplificationComponent As IComponent In SourceComponents
                    ' Reference comparison skips only the component itself; two separate objects
                    ' with equal coordinates are still tested against each other.
                    If Not CurrentComponent Is SimplificationComponent Then

                        If CurrentComponent.ComponentType = ComponentTypes.Line And SimplificationComponent.ComponentType = ComponentTypes.Line Then

                            ' A line is covered when both of its end points lie on the other
                            ' line, as judged by IsPointOnLine. Of two lines that cover each
                            ' other, the first one is kept.
                            If SimplificationComponent.IsPointOnLine(CurrentComponent.StartPoint) And SimplificationComponent.IsPointOnLine(CurrentComponent.EndPoint) And Not (CurrentComponent.IsPointOnLine(SimplificationComponent.StartPoint) And CurrentComponent.IsPointOnLine(SimplificationComponent.EndPoint) And Array.IndexOf(SourceComponents, SimplificationComponent) > Array.IndexOf(SourceComponents, CurrentComponent)) Then

                                IncludeComponent = False

                            End If

                        ElseIf CurrentComponent.ComponentType = ComponentTypes.Radius And SimplificationComponent.ComponentType = ComponentTypes.Radius Then


                            ' Arcs are compared only when their BrabeRen points agree within 0.001
                            ' on each axis and their radii within 0.001. The current arc is then
                            ' dropped if its angle span lies inside the other's, with 0.001 slack
                            ' at both ends. Example: same centre and radius, current 0.5 to 1.0,
                            ' other 0.0 to 1.5, so the current arc goes. For two arcs with the
                            ' same span, the tie-break on position in SourceComponents keeps the
                            ' earlier one, as for lines.
                            If Math.Abs(DirectCast(CurrentComponent, RadiusComponent).BrabeRen.X - DirectCast(SimplificationComponent, RadiusComponent).BrabeRen.X) < 0.001 And Math.Abs(DirectCast(CurrentComponent, RadiusComponent).BrabeRen.Y - DirectCast(SimplificationComponent, RadiusComponent).BrabeRen.Y) < 0.001 Then
                                If Math.Abs(DirectCast(CurrentComponent, RadiusComponent).Radius - DirectCast(SimplificationComponent, RadiusComponent).Radius) < 0.001 Then

                                    If DirectCast(CurrentComponent, RadiusComponent).StartAngle >= DirectCast(SimplificationComponent, RadiusComponent).StartAngle - 0.001 And DirectCast(CurrentComponent, RadiusComponent).EndAngle <= DirectCast(SimplificationComponent, RadiusComponent).EndAngle + 0.001 And Not (DirectCast(SimplificationComponent, RadiusComponent).StartAngle >= DirectCast(CurrentComponent, RadiusComponent).StartAngle - 0.001 And DirectCast(SimplificationComponent, RadiusComponent).EndAngle <= DirectCast(CurrentComponent, RadiusComponent).EndAngle + 0.001 And Array.IndexOf(SourceComponents, SimplificationComponent) > Array.IndexOf(SourceComponents, CurrentComponent)) Then
                                        IncludeComponent = False

                                    End If

                                End If

                            End If

                        End If

                    End If
                Next


                If IncludeComponent Then
                    ' The copy is made through the matching concrete type, so a component must be
                    ' the class its ComponentType reports for DirectCast to succeed.
                    Select Case CurrentComponent.ComponentType

                        Case ComponentTypes.Line
                            SimplifiedList.Add(New LineComponent(DirectCast(CurrentComponent, LineComponent)))
                        Case ComponentTypes.Radius
                            SimplifiedList.Add(New RadiusComponent(DirectCast(CurrentComponent, RadiusComponent)))
                    End Select
                End If

            Next


            Return SimplifiedList.ToArray


        End Function


        ''' <summary>
        ''' Pairs each point in SourcePoints, in input order, with a count of the Line and Radius
        ''' components whose carrier line the point lies on or lies on one particular side of. A
        ''' point repeated in SourcePoints gets its own entry each time, and components of other
        ''' types add nothing to the count.
        ''' </summary>
        Public Shared Function GetPointOverlapParings(ByVal SourcePoints() As PointD, ByVal SourceComponents() As IComponent) As KeyValuePair(Of PointD, Integer)()

            Dim ReturnList As New List(Of KeyValuePair(Of PointD, Integer))

            For Each CurrentPoint As PointD In SourcePoints
                Dim OverlapCount As Integer = 0
                For Each SourceComponent As IComponent In SourceComponents

                    Select Case SourceComponent.ComponentType
                        Case ComponentTypes.Line

                            ' Both vectors start at the line's StartPoint, so the difference of
                            ' their directions shows where CurrentPoint lies relative to the line
                            ' through StartPoint and EndPoint.
                            Dim SourceVector As New VectorComponent
                            Dim TestVector As New VectorComponent

                            SourceVector.GenerateFromStartPointEndPoint(SourceComponent.StartPoint, SourceComponent.EndPoint)
                            TestVector.GenerateFromStartPointEndPoint(SourceComponent.StartPoint, CurrentPoint)

                            ' VB Mod keeps the sign of the dividend, so a negative difference
                            ' stays negative here and is lifted by 2π on the next line. Example:
                            ' TestVector.Direction 0.2 against SourceVector.Direction 1.0 gives
                            ' -0.8, lifted to about 5.48.
                            Dim RelativeDirection As Double = (TestVector.Direction - SourceVector.Direction) Mod (Math.PI * 2)
                            If RelativeDirection < 0 Then RelativeDirection += Math.PI * 2
                            ' Relative directions strictly between 1e-6 and π−1e-6 add nothing;
                            ' everything else adds one, including values near 0, near π and the
                            ' whole range from π to 2π. With the numbers above, 5.48 is counted,
                            ' while Test 1.0 against Source 0.2 gives 0.8 and is not.
                            If RelativeDirection > 0.000001 And RelativeDirection < Math.PI - 0.000001 Then


                            Else
                                OverlapCount += 1
                            End If


                        Case ComponentTypes.Radius

                            Dim SourceVector As New VectorComponent
                            Dim TestVector As New VectorComponent
                            ' An arc is judged by its chord: a LineComponent from the arc's
                            ' StartPoint to EndPoint, stretched below, stands in for it.
                            Dim TrimmedLineComponent As New LineComponent(SourceComponent.StartPoint, SourceComponent.EndPoint, False)
                            Dim ScaleVector As New VectorComponent

                            ' ScaleVector takes the chord direction, is reset to magnitude 10000
                            ' along it to push the end point outward through GetDestinationPoint,
                            ' then turned by π to push the start point the other way, so the chord
                            ' becomes a long segment on the same line.
                            ScaleVector.GenerateFromStartPointEndPoint(TrimmedLineComponent.StartPoint, TrimmedLineComponent.EndPoint)
                            ScaleVector.GenerateFromMagnitudeAndDirection(10000, ScaleVector.Direction)
                            TrimmedLineComponent.EndPoint = ScaleVector.GetDestinationPoint(TrimmedLineComponent.EndPoint)

                            ScaleVector.GenerateFromMagnitudeAndDirection(10000, ScaleVector.Direction + Math.PI)
                            TrimmedLineComponent.StartPoint = ScaleVector.GetDestinationPoint(TrimmedLineComponent.StartPoint)

                            ' The reference vector runs from the stretched end toward the start or
                            ' the other way round depending on whether StartAngle is below π,
                            ' which flips which side of the chord is counted.
                            If DirectCast(SourceComponent, RadiusComponent).StartAngle < Math.PI Then
                                SourceVector.GenerateFromStartPointEndPoint(TrimmedLineComponent.EndPoint, TrimmedLineComponent.StartPoint)
                                TestVector.GenerateFromStartPointEndPoint(TrimmedLineComponent.EndPoint, CurrentPoint)
                            Else
                                SourceVector.GenerateFromStartPointEndPoint(TrimmedLineComponent.StartPoint, TrimmedLineComponent.EndPoint)
                                TestVector.GenerateFromStartPointEndPoint(TrimmedLineComponent.StartPoint, CurrentPoint)
                            End If

                            Dim RelativeDirection As Double = (TestVector.Direction - SourceVector.Direction) Mod (Math.PI * 2)
                            If RelativeDirection < 0 Then RelativeDirection += Math.PI * 2
                            ' Same band as for lines: a point on the chord's line or with relative
                            ' direction from π−1e-6 up to 2π adds one.
                            If RelativeDirection <= 0.000001 Or RelativeDirection >= Math.PI - 0.000001 Then
                                OverlapCount += 1
                            End If
                    End Select

                Next
                ReturnList.Add(New KeyValuePair(Of PointD, Integer)(CurrentPoint, OverlapCount))


            Next


            Return ReturnList.ToArray

        End Function

        ''' <summary>
        ''' Rebuilds pieces running between pairs of source points. Two points are joined when the
        ''' same component object appears in both points' entries of PointComponentParings, and a
        ''' copy of that component is cut to run from one point to the other. WorkingParings mirrors
        ''' the input points with empty lists, and passes repeat until every working point holds at
        ''' least two pieces or the pass limit is reached. The result holds each joining piece once,
        ''' whichever way round its ends lie.
        ''' </summary>
        Private Shared Function NewGetParedComponents(ByVal PointComponentParings() As PointComponentsParing, ByVal RawComponents() As IComponent) As IComponent()

            Dim RebuildList As New List(Of IComponent)
            Dim WorkingParings As New List(Of PointComponentsParing)
            Dim ParingsComplete As Boolean = False
            ' Counts passes; it is checked against the limit at the end of each pass.
            Dim InterationCount As Integer = 0

            For Each CurrentParing As PointComponentsParing In PointComponentParings

                ' Each working entry keeps the source point but starts with a new empty list, so
                ' pieces are only ever added to working entries and the input parings are only
                ' read.
                Dim NewParing As New PointComponentsParing(CurrentParing.SourcePoint, New List(Of IComponent))
                WorkingParings.Add(NewParing)

            Next

            While ParingsComplete = False
                For Each CurrentParing As PointComponentsParing In WorkingParings

                    ' Points already holding two or more pieces are passed over in this and every
                    ' later pass.
                    If CurrentParing.Components.Count < 2 Then

                        Dim MasterParing As New PointComponentsParing

                        ' The input entry is found by = on SourcePoint, and the first match wins,
                        ' so duplicate points in the input all use the first one's component list.
                        For Each SearchMasterParing As PointComponentsParing In PointComponentParings
                            If SearchMasterParing.SourcePoint = CurrentParing.SourcePoint Then
                                MasterParing = SearchMasterParing
                                Exit For
                            End If
                        Next

                        If Not IsNothing(MasterParing) Then


                            For Each MasterComponent As IComponent In MasterParing.Components

                                For Each OtherPointParing As PointComponentsParing In WorkingParings
                                    ' Positions in WorkingParings, not the objects, decide whether
                                    ' the other entry is the current point itself.
                                    If WorkingParings.IndexOf(CurrentParing) <> WorkingParings.IndexOf(OtherPointParing) Then
                                        Dim NewComponentAssigned As Boolean = False

                                        Dim OtherMasterParing As New PointComponentsParing
                                        For Each SearchMasterParing As PointComponentsParing In PointComponentParings
                                            If SearchMasterParing.SourcePoint = OtherPointParing.SourcePoint Then
                                                OtherMasterParing = SearchMasterParing
                                                Exit For
                                            End If
                                        Next
                                        For Each OtherMasterComponent As IComponent In OtherMasterParing.Components
                                            ' A shared component is recognised by reference
                                            ' identity, so equal but separate objects in the two
                                            ' input lists do not join the points.
                                            If MasterComponent Is OtherMasterComponent Then

                                                Dim NewComponent As IComponent = Nothing
                                                Select Case MasterComponent.ComponentType
                                                    Case ComponentTypes.Line
                                                        ' The line copy is rewritten to run from the current
                                                        ' point to the other point, so its direction follows
                                                        ' the order in which the points are visited.
                                                        NewComponent = New LineComponent(DirectCast(MasterComponent, LineComponent))
                                                        NewComponent.StartPoint = CurrentParing.SourcePoint
                                                        NewComponent.EndPoint = OtherPointParing.SourcePoint
                                                    Case ComponentTypes.Radius
                                                        NewComponent = New RadiusComponent(DirectCast(MasterComponent, RadiusComponent))

                                                        ' The arc copy keeps the master's centre and radius;
                                                        ' its StartAngle and EndAngle become the directions
                                                        ' from BrabeRen to the current point and to the
                                                        ' other point.
                                                        Dim TestVector As New VectorComponent
                                                        TestVector.GenerateFromStartPointEndPoint(DirectCast(NewComponent, RadiusComponent).BrabeRen, CurrentParing.SourcePoint)
                                                        DirectCast(NewComponent, RadiusComponent).StartAngle = TestVector.Direction

                                                        TestVector.GenerateFromStartPointEndPoint(DirectCast(NewComponent, RadiusComponent).BrabeRen, OtherPointParing.SourcePoint)
                                                        DirectCast(NewComponent, RadiusComponent).EndAngle = TestVector.Direction


                                                End Select

                                                If Not IsNothing(NewComponent) Then

                                                    Dim NewComponentFound As Boolean = False
                                                    Dim NewComponentExists As Boolean = False
                                                    For Each CheckComponent As IComponent In CurrentParing.Components

                                                        ' A piece counts as already present when its ends
                                                        ' match another's within 0.001 on each axis, in the
                                                        ' same or the reverse order. Example: a new line
                                                        ' (0,0)-(5,0) matches an existing (5,0)-(0,0). Only
                                                        ' end points are compared, so a line and an arc with
                                                        ' the same ends also match.
                                                        If Math.Abs(NewComponent.StartPoint.X - CheckComponent.StartPoint.X) < 0.001 And Math.Abs(NewComponent.StartPoint.Y - CheckComponent.StartPoint.Y) < 0.001 And Math.Abs(NewComponent.EndPoint.X - CheckComponent.EndPoint.X) < 0.001 And Math.Abs(NewComponent.EndPoint.Y - CheckComponent.EndPoint.Y) < 0.001 Then
                                                            NewComponentFound = True
                                                        ElseIf Math.Abs(NewComponent.EndPoint.X - CheckComponent.StartPoint.X) < 0.001 And Math.Abs(NewComponent.EndPoint.Y - CheckComponent.StartPoint.Y) < 0.001 And Math.Abs(NewComponent.StartPoint.X - CheckComponent.EndPoint.X) < 0.001 And Math.Abs(NewComponent.StartPoint.Y - CheckComponent.EndPoint.Y) < 0.001 Then
                                                            NewComponentFound = True
                                                        End If
                                                    Next


                                                    ' The same end-point test against RebuildList keeps
                                                    ' the returned set free of repeats, since both
                                                    ' points of a pair will each try to add the piece
                                                    ' they share.
                                                    For Each CheckComponent As IComponent In RebuildList


                                                        If Math.Abs(NewComponent.StartPoint.X - CheckComponent.StartPoint.X) < 0.001 And Math.Abs(NewComponent.StartPoint.Y - CheckComponent.StartPoint.Y) < 0.001 And Math.Abs(NewComponent.EndPoint.X - CheckComponent.EndPoint.X) < 0.001 And Math.Abs(NewComponent.EndPoint.Y - CheckComponent.EndPoint.Y) < 0.001 Then
                                                            NewComponentExists = True
                                                        ElseIf Math.Abs(NewComponent.EndPoint.X - CheckComponent.StartPoint.X) < 0.001 And Math.Abs(NewComponent.EndPoint.Y - CheckComponent.StartPoint.Y) < 0.001 And Math.Abs(NewComponent.StartPoint.X - CheckComponent.EndPoint.X) < 0.001 And Math.Abs(NewComponent.StartPoint.Y - CheckComponent.EndPoint.Y) < 0.001 Then
                                                            NewComponentExists = True
                                                        End If
                                                    Next

                                                    ' A piece may be recorded on this point while
                                                    ' already in RebuildList, or the reverse; either
                                                    ' addition counts as progress for the exits below.
                                                    If NewComponentFound = False Then
                                                        CurrentParing.Components.Add(NewComponent)
                                                        NewComponentAssigned = True
                                                    End If

                                                    If NewComponentExists = False Then
                                                        RebuildList.Add(NewComponent)
                                                        NewComponentAssigned = True
                                                    End If

                                                End If

                                            End If

                                            ' Once a piece has been recorded, the search stops for
                                            ' this master component, so each master component
                                            ' yields at most one new piece per pass.
                                            If NewComponentAssigned Then Exit For


                                        Next

                                        If NewComponentAssigned Then Exit For

                                    End If


                                Next

                            Next

                        End If

                    End If

                Next


                ' The pass counts as complete only when every working point has two or more
                ' pieces.
                ParingsComplete = True
                For Each CurrentParing As PointComponentsParing In WorkingParings
                    If CurrentParing.Components.Count < 2 Then
                        ParingsComplete = False
                        Exit For
                    End If
                Next


                ' The counter is tested before it is incremented, so the loop ends after the pass
                ' made while it holds 51: at most 52 passes when some point never reaches two
                ' pieces.
                If InterationCount > 50 Then Exit While
                InterationCount += 1
            End While


            ' Pieces come back in the order they were first added, across all passes.
            Return RebuildList.ToArray


        End Function

        ''' <summary>
        ''' Same as the two-argument form with UseGenericRadiusCalculation True, so arcs are
        ''' labelled by the direction of their chord.
        ''' </summary>
        Public Shared Function AssignGenericComponentLocations(ByVal SourceComponents() As IComponent) As Boolean

            Return AssignGenericComponentLocations(SourceComponents, True)
        End Function

        ''' <summary>
        ''' Sets ComponentLocation in place on each Line and Radius component and always returns
        ''' True. Lines are labelled by their vector direction; arcs by their chord direction, or,
        ''' when UseGenericRadiusCalculation is False, by GetRadiusLineOrientation and the sign of
        ''' SweepAngle. Components of other types are left untouched.
        ''' </summary>
        Public Shared Function AssignGenericComponentLocations(ByVal SourceComponents() As IComponent, ByVal UseGenericRadiusCalculation As Boolean) As Boolean
            'This function is used to assign the proper location (head, sill, leftside, or rightside) to all contained components.

            For Each MasterComponent As IComponent In SourceComponents

                Select Case MasterComponent.ComponentType

                    Case ComponentTypes.Line
                        Dim WorkingComponent As LineComponent = DirectCast(MasterComponent, LineComponent)
                        Dim WorkingVector As VectorComponent = WorkingComponent.GetVector

                        ' The first matching test wins, so the order of these tests matters. A
                        ' direction within 1e-4 rad of 0 or 2π is labelled Head before any
                        ' other band is checked.
                        If Math.Abs(WorkingVector.Direction) < 0.0001 Or Math.Abs(WorkingVector.Direction - Math.PI * 2) < 0.0001 Then
                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                        ElseIf Math.Abs(WorkingVector.Direction - Math.PI) < 0.0001 Then
                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                        ElseIf Math.Abs(WorkingVector.Direction - Math.PI / 2) < 0.0001 Then
                            WorkingComponent.ComponentLocation = ComponentLocations.LeftSide
                        ElseIf Math.Abs(WorkingVector.Direction - Math.PI * 1.5) < 0.0001 Then
                            WorkingComponent.ComponentLocation = ComponentLocations.RightSide
                        ElseIf WorkingVector.Direction > 0 And WorkingVector.Direction < Math.PI / 2 Then
                            WorkingComponent.ComponentLocation = ComponentLocations.LeftHead
                        ElseIf WorkingVector.Direction > Math.PI / 2 And WorkingVector.Direction < Math.PI Then
                            WorkingComponent.ComponentLocation = ComponentLocations.LeftSill
                        ElseIf WorkingVector.Direction > Math.PI And WorkingVector.Direction < Math.PI * 1.5 Then
                            WorkingComponent.ComponentLocation = ComponentLocations.RightSill
                        ElseIf WorkingVector.Direction > Math.PI * 1.5 And WorkingVector.Direction < Math.PI * 2 Then
                            WorkingComponent.ComponentLocation = ComponentLocations.RightHead
                        End If

                    Case ComponentTypes.Radius
                        If UseGenericRadiusCalculation Then

                            ' The chord stands in for the arc so that the line bands apply; only
                            ' the resulting label is copied back onto the arc at the end.
                            Dim WorkingComponent As New LineComponent(MasterComponent.StartPoint, MasterComponent.EndPoint, False)
                            Dim WorkingVector As VectorComponent = WorkingComponent.GetVector

                            ' Same thresholds and order as the line case; a change to one set has
                            ' to be made in the other for lines and arcs to stay labelled alike.
                            If Math.Abs(WorkingVector.Direction) < 0.0001 Or Math.Abs(WorkingVector.Direction - Math.PI * 2) < 0.0001 Then
                                WorkingComponent.ComponentLocation = ComponentLocations.Head
                            ElseIf Math.Abs(WorkingVector.Direction - Math.PI) < 0.0001 Then
                                WorkingComponent.ComponentLocation = ComponentLocations.Sill
                            ElseIf Math.Abs(WorkingVector.Direction - Math.PI / 2) < 0.0001 Then
                                WorkingComponent.ComponentLocation = ComponentLocations.LeftSide
                            ElseIf Math.Abs(WorkingVector.Direction - Math.PI * 1.5) < 0.0001 Then
                                WorkingComponent.ComponentLocation = ComponentLocations.RightSide
                            ElseIf WorkingVector.Direction > 0 And WorkingVector.Direction < Math.PI / 2 Then
                                WorkingComponent.ComponentLocation = ComponentLocations.LeftHead
                            ElseIf WorkingVector.Direction > Math.PI / 2 And WorkingVector.Direction < Math.PI Then
                                WorkingComponent.ComponentLocation = ComponentLocations.LeftSill
                            ElseIf WorkingVector.Direction > Math.PI And WorkingVector.Direction < Math.PI * 1.5 Then
                                WorkingComponent.ComponentLocation = ComponentLocations.RightSill
                            ElseIf WorkingVector.Direction > Math.PI * 1.5 And WorkingVector.Direction < Math.PI * 2 Then
                                WorkingComponent.ComponentLocation = ComponentLocations.RightHead
                            End If
                            DirectCast(MasterComponent, RadiusComponent).ComponentLocation = WorkingComponent.ComponentLocation

                        Else

                            Dim WorkingComponent As RadiusComponent = DirectCast(MasterComponent, RadiusComponent)
                            ' Orientations not listed in the cases below leave ComponentLocation
                            ' as it was.
                            Dim TestOrientation As RadiusComponent.RadiusComponentOrientations = WorkingComponent.GetRadiusLineOrientation


                            Select Case TestOrientation
                                ' For single-quadrant arcs only the sign of SweepAngle matters:
                                ' positive gives Sill in the top quadrants and Head in the bottom
                                ' ones, and a zero sweep goes with the negative case.
                                Case RadiusComponent.RadiusComponentOrientations.TopRightQuadrantSegment
                                    If WorkingComponent.SweepAngle > 0 Then WorkingComponent.ComponentLocation = ComponentLocations.Sill Else WorkingComponent.ComponentLocation = ComponentLocations.Head


                                Case RadiusComponent.RadiusComponentOrientations.TopLeftQuadrantSegment
                                    If WorkingComponent.SweepAngle > 0 Then WorkingComponent.ComponentLocation = ComponentLocations.Sill Else WorkingComponent.ComponentLocation = ComponentLocations.Head


                                Case RadiusComponent.RadiusComponentOrientations.BottomLeftQuadrantSegment
                                    If WorkingComponent.SweepAngle > 0 Then WorkingComponent.ComponentLocation = ComponentLocations.Head Else WorkingComponent.ComponentLocation = ComponentLocations.Sill


                                Case RadiusComponent.RadiusComponentOrientations.BottomRightQuadrantSegment
                                    If WorkingComponent.SweepAngle > 0 Then WorkingComponent.ComponentLocation = ComponentLocations.Head Else WorkingComponent.ComponentLocation = ComponentLocations.Sill


                                ' Top half circles and TR_TL segments come out Sill for positive
                                ' SweepAngle and Head otherwise; inside each sign every delta
                                ' branch gives the same label, so the angles do not change the
                                ' result.
                                Case RadiusComponent.RadiusComponentOrientations.TopHalfCircle, RadiusComponent.RadiusComponentOrientations.TR_TL_QuadrantSegment
                                    Dim ReferenceAngle As Double = Math.PI / 2
                                    Dim StartAngleDelta As Double = Math.Abs(WorkingComponent.StartAngle - ReferenceAngle)
                                    Dim EndAngleDelta As Double = Math.Abs(WorkingComponent.EndAngle - ReferenceAngle)

                                    If WorkingComponent.SweepAngle > 0 Then
                                        If StartAngleDelta = EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                                        ElseIf StartAngleDelta > EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                                        Else
                                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                                        End If
                                    Else
                                        If StartAngleDelta = EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                                        ElseIf StartAngleDelta > EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                                        Else
                                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                                        End If
                                    End If


                                ' Bottom half circles and BL_BR segments come out Head for
                                ' positive SweepAngle and Sill otherwise, again whatever the
                                ' deltas are.
                                Case RadiusComponent.RadiusComponentOrientations.BottomHalfCircle, RadiusComponent.RadiusComponentOrientations.BL_BR_QuadrantSegment
                                    Dim ReferenceAngle As Double = Math.PI * 1.5
                                    Dim StartAngleDelta As Double = Math.Abs(WorkingComponent.StartAngle - ReferenceAngle)
                                    Dim EndAngleDelta As Double = Math.Abs(WorkingComponent.EndAngle - ReferenceAngle)

                                    If WorkingComponent.SweepAngle > 0 Then
                                        If StartAngleDelta = EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                                        ElseIf StartAngleDelta > EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                                        Else
                                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                                        End If
                                    Else
                                        If StartAngleDelta = EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                                        ElseIf StartAngleDelta > EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                                        Else
                                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                                        End If
                                    End If

                                ' Left-hand arcs are measured against π. Equal distances of both
                                ' ends from π, compared exactly with no tolerance, give LeftSide.
                                ' Otherwise, with positive SweepAngle, a start farther from π than
                                ' the end gives Head and a nearer start gives Sill; a non-positive
                                ' sweep swaps those. Example: StartAngle 0.6π and EndAngle 1.5π
                                ' lie 0.4π and 0.5π from π, so a positive sweep gives Sill.
                                Case RadiusComponent.RadiusComponentOrientations.LeftHalfCircle, RadiusComponent.RadiusComponentOrientations.TL_BL_QuadrantSegment
                                    Dim ReferenceAngle As Double = Math.PI
                                    Dim StartAngleDelta As Double = Math.Abs(WorkingComponent.StartAngle - ReferenceAngle)
                                    Dim EndAngleDelta As Double = Math.Abs(WorkingComponent.EndAngle - ReferenceAngle)

                                    If WorkingComponent.SweepAngle > 0 Then
                                        If StartAngleDelta = EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.LeftSide
                                        ElseIf StartAngleDelta > EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                                        Else
                                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                                        End If
                                    Else
                                        If StartAngleDelta = EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.LeftSide
                                        ElseIf StartAngleDelta > EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                                        Else
                                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                                        End If
                                    End If

                                ' Right-hand arcs are measured against 2π, so an end at 0.1 rad
                                ' counts as about 6.18 away while one at 6.2 rad is about 0.08
                                ' away. Equal distances give RightSide; with positive SweepAngle a
                                ' start farther from 2π gives Sill and a nearer one Head, reversed
                                ' for a non-positive sweep.
                                Case RadiusComponent.RadiusComponentOrientations.RightHalfCircle, RadiusComponent.RadiusComponentOrientations.BR_TR_QuadrantSegment
                                    Dim ReferenceAngle As Double = Math.PI * 2
                                    Dim StartAngleDelta As Double = Math.Abs(WorkingComponent.StartAngle - ReferenceAngle)
                                    Dim EndAngleDelta As Double = Math.Abs(WorkingComponent.EndAngle - ReferenceAngle)

                                    If WorkingComponent.SweepAngle > 0 Then
                                        If StartAngleDelta = EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.RightSide
                                        ElseIf StartAngleDelta > EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                                        Else
                                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                                        End If
                                    Else
                                        If StartAngleDelta = EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.RightSide
                                        ElseIf StartAngleDelta > EndAngleDelta Then
                                            WorkingComponent.ComponentLocation = ComponentLocations.Head
                                        Else
                                            WorkingComponent.ComponentLocation = ComponentLocations.Sill
                                        End If
                                    End If

                            End Select

                        End If
                End Select

            Next

            Return True


        End Function

        ''' <summary>
        ''' Even-odd ray test: counts the edges crossed by a horizontal ray from TestPoint toward
        ''' larger X, and an odd count means inside. The loop runs i up to Length and wraps with
        ''' Mod, so the last edge joins the last vertex back to the first. At least one point is
        ''' needed, as element 0 is read first. Example: square (0,0),(10,0),(10,10),(0,10) with
        ''' TestPoint (5,5) gives one crossing, on edge (10,0)-(10,10), so the result is True.
        ''' </summary>
        Public Shared Function IsPointInPolygon(ByVal SourcePoints() As PointD, ByVal TestPoint As PointD) As Boolean
            'this function will test a point to see if it is within a defined polygon

            Dim intersectCount As Integer = 0
            Dim xinters As Double = 0
            Dim p2 As PointD = SourcePoints(0)
            Dim p1 As PointD
            For i As Integer = 1 To SourcePoints.Length
                p1 = SourcePoints(i Mod SourcePoints.Length)
                ' The Y range is open at the edge's lower end and closed at its upper end, so a
                ' ray through a vertex where one edge ends from below and the next rises counts
                ' only once.
                If TestPoint.Y > [Math].Min(p2.Y, p1.Y) Then
                    If TestPoint.Y <= [Math].Max(p2.Y, p1.Y) Then
                        If TestPoint.X <= [Math].Max(p2.X, p1.X) Then
                            ' Horizontal edges are skipped, which also keeps the division below
                            ' from having a zero denominator.
                            If p2.Y <> p1.Y Then
                                ' X at which the edge reaches the ray's height; a vertical edge
                                ' counts without comparing against it, since its X is fixed and
                                ' already passed the Max test.
                                xinters = (TestPoint.Y - p2.Y) * (p1.X - p2.X) / (p1.Y - p2.Y) + p2.X
                                If (p2.X = p1.X) Or TestPoint.X <= xinters Then

                                    intersectCount += 1
                                End If
                            End If
                        End If
                    End If
                End If
                p2 = p1
            Next

            If intersectCount Mod 2 = 0 Then
                Return False
            Else
                Return True
            End If

        End Function
#Region "New/Experimental Routines"

        Public Shared Function GetAllPointDetails(ByVal SourceShapes() As AAdvacnedDrawingParametric) As ExtendedPointDetails()

            Dim ReturnList As New List(Of ExtendedPointDetails)

            For Each CurrentShape As AAdvacnedDrawingParametric In SourceShapes


            Next

            Return ReturnList.ToArray

        End Function

        ''' <summary>
        ''' The lowest Y wins, and points whose Y is within 0.001 of the point currently held are
        ''' tie-broken by smaller X. The tolerance is measured against the held point, so a point up
        ''' to 0.001 higher with smaller X replaces it and later ties use that higher Y. Example:
        ''' (5,0), (1,0.0005), (0,3) gives (1,0.0005). An empty array returns the seed point.
        ''' </summary>
        Public Shared Function GetBottomLeftPoint(ByVal SourcePoints() As PointD) As PointD

            ' The seed lies at the far corner of the Single range so that the first ordinary point
            ' replaces it.
            Dim ReturnPoint As New PointD(Single.MaxValue, Single.MaxValue)

            For Each CurrentPoint As PointD In SourcePoints
                If Math.Abs(CurrentPoint.Y - ReturnPoint.Y) < 0.001 Then
                    If CurrentPoint.X < ReturnPoint.X Then
                        ReturnPoint = CurrentPoint
                    End If
                ElseIf CurrentPoint.Y < ReturnPoint.Y Then
                    ReturnPoint = CurrentPoint
                End If
            Next


            Return ReturnPoint

        End Function

        ''' <summary>
        ''' As GetBottomLeftPoint, but ties on the lowest Y go to the larger X, which is why the
        ''' seed starts X at Single.MinValue.
        ''' </summary>
        Public Shared Function GetBottomRightPoint(ByVal SourcePoints() As PointD) As PointD

            Dim ReturnPoint As New PointD(Single.MinValue, Single.MaxValue)

            For Each CurrentPoint As PointD In SourcePoints
                If Math.Abs(CurrentPoint.Y - ReturnPoint.Y) < 0.001 Then
                    If CurrentPoint.X > ReturnPoint.X Then
                        ReturnPoint = CurrentPoint
                    End If
                ElseIf CurrentPoint.Y < ReturnPoint.Y Then
                    ReturnPoint = CurrentPoint
                End If
            Next


            Return ReturnPoint

        End Function

        ''' <summary>
        ''' The highest Y wins; Y values within 0.001 of the held point are tie-broken by smaller X.
        ''' </summary>
        Public Shared Function GetTopLeftPoint(ByVal SourcePoints() As PointD) As PointD

            Dim ReturnPoint As New PointD(Single.MaxValue, Single.MinValue)

            For Each CurrentPoint As PointD In SourcePoints
                If Math.Abs(CurrentPoint.Y - ReturnPoint.Y) < 0.001 Then
                    If CurrentPoint.X < ReturnPoint.X Then
                        ReturnPoint = CurrentPoint
                    End If
                ElseIf CurrentPoint.Y > ReturnPoint.Y Then
                    ReturnPoint = CurrentPoint
                End If
            Next


            Return ReturnPoint

        End Function

        ''' <summary>
        ''' The highest Y wins; Y values within 0.001 of the held point are tie-broken by larger X.
        ''' </summary>
        Public Shared Function GetTopRightPoint(ByVal SourcePoints() As PointD) As PointD

            Dim ReturnPoint As New PointD(Single.MinValue, Single.MinValue)

            For Each CurrentPoint As PointD In SourcePoints
                If Math.Abs(CurrentPoint.Y - ReturnPoint.Y) < 0.001 Then
                    If CurrentPoint.X > ReturnPoint.X Then
                        ReturnPoint = CurrentPoint
                    End If
                ElseIf CurrentPoint.Y > ReturnPoint.Y Then
                    ReturnPoint = CurrentPoint
                End If
            Next


            Return ReturnPoint

        End Function


        ''' <summary>
        ''' X becomes the primary axis here: the smallest X wins, and X values within 0.001 of the
        ''' held point are tie-broken by larger Y.
        ''' </summary>
        Public Shared Function GetLeftTopPoint(ByVal SourcePoints() As PointD) As PointD

            Dim ReturnPoint As New PointD(Single.MaxValue, Single.MinValue)

            For Each CurrentPoint As PointD In SourcePoints
                If Math.Abs(CurrentPoint.X - ReturnPoint.X) < 0.001 Then
                    If CurrentPoint.Y > ReturnPoint.Y Then
                        ReturnPoint = CurrentPoint
                    End If
                ElseIf CurrentPoint.X < ReturnPoint.X Then
                    ReturnPoint = CurrentPoint
                End If
            Next


            Return ReturnPoint

        End Function

        ''' <summary>
        ''' The smallest X wins; X values within 0.001 of the held point are tie-broken by smaller
        ''' Y.
        ''' </summary>
        Public Shared Function GetLeftBottomPoint(ByVal SourcePoints() As PointD) As PointD

            Dim ReturnPoint As New PointD(Single.MaxValue, Single.MaxValue)

            For Each CurrentPoint As PointD In SourcePoints
                If Math.Abs(CurrentPoint.X - ReturnPoint.X) < 0.001 Then
                    If CurrentPoint.Y < ReturnPoint.Y Then
                        ReturnPoint = CurrentPoint
                    End If
                ElseIf CurrentPoint.X < ReturnPoint.X Then
                    ReturnPoint = CurrentPoint
                End If
            Next


            Return ReturnPoint

        End Function


        ''' <summary>
        ''' The largest X wins; X values within 0.001 of the held point are tie-broken by larger Y.
        ''' </summary>
        Public Shared Function GetRightTopPoint(ByVal SourcePoints() As PointD) As PointD

            Dim ReturnPoint As New PointD(Single.MinValue, Single.MinValue)

            For Each CurrentPoint As PointD In SourcePoints
                If Math.Abs(CurrentPoint.X - ReturnPoint.X) < 0.001 Then
                    If CurrentPoint.Y > ReturnPoint.Y Then
                        ReturnPoint = CurrentPoint
                    End If
                ElseIf CurrentPoint.X > ReturnPoint.X Then
                    ReturnPoint = CurrentPoint
                End If
            Next


            Return ReturnPoint

        End Function

        ''' <summary>
        ''' The largest X wins; X values within 0.001 of the held point are tie-broken by smaller Y.
        ''' </summary>
        Public Shared Function GetRightBottomPoint(ByVal SourcePoints() As PointD) As PointD

            Dim ReturnPoint As New PointD(Single.MinValue, Single.MaxValue)

            For Each CurrentPoint As PointD In SourcePoints
                If Math.Abs(CurrentPoint.X - ReturnPoint.X) < 0.001 Then
                    If CurrentPoint.Y < ReturnPoint.Y Then
                        ReturnPoint = CurrentPoint
                    End If
                ElseIf CurrentPoint.X > ReturnPoint.X Then
                    ReturnPoint = CurrentPoint
                End If
            Next


            Return ReturnPoint

        End Function

        ''' <summary>
        ''' Links each vertex of ShapeA to its nearest vertex of ShapeB, giving one line per ShapeA
        ''' vertex in the order GetAllVerticies returns them.
        ''' </summary>
        Public Shared Function GetLinkingLines(ByVal ShapeA As AAdvacnedDrawingParametric, ByVal ShapeB As AAdvacnedDrawingParametric) As LineComponent()

            Dim LineComponentsList As New List(Of LineComponent)

            For Each CurrentPoint As PointD In ShapeA.GetAllVerticies

                ' Placeholder from (-10000,0) to (10000,0) whose Length is the distance to beat;
                ' if no ShapeB vertex is nearer, this placeholder is what gets added.
                Dim WorkingLine As New LineComponent(New PointD(-10000, 0), New PointD(10000, 0), False)

                For Each RelativePoint As PointD In ShapeB.GetAllVerticies

                    Dim TestVector As New VectorComponent
                    TestVector.GenerateFromStartPointEndPoint(CurrentPoint, RelativePoint)
                    ' Strictly less-than, so of equally near vertices the first one found is kept;
                    ' the next comparison reads WorkingLine.Length after its end points were last
                    ' set.
                    If TestVector.Magnitude < WorkingLine.Length Then
                        WorkingLine.StartPoint = New PointD(CurrentPoint.X, CurrentPoint.Y)
                        WorkingLine.EndPoint = New PointD(RelativePoint.X, RelativePoint.Y)
                    End If

                Next

                LineComponentsList.Add(WorkingLine)
            Next


            Return LineComponentsList.ToArray

        End Function
        ''' <summary>
        ''' Lays arcs centred on successive points of SourceBrabeRens so that each arc's radius plus
        ''' the next arc's radius equals the gap between their centres; fewer than two points give
        ''' an empty array. The first radius is half the first gap plus RadiiOffset, and each later
        ''' radius is the previous gap minus the previous radius. Example: centres (0,0), (10,0),
        ''' (16,0) with RadiiOffset 1 give radii 6, 4 and 2.
        ''' </summary>
        Public Shared Function GenerateTraversingCurveList(ByVal SourceBrabeRens() As PointD, ByVal InvertCurves As Boolean, ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal RadiiOffset As Double) As RadiusComponent()

            Dim ReturnList As New List(Of RadiusComponent)

            If SourceBrabeRens.Length >= 2 Then

                Dim PreviousCenterDimension As New VectorComponent
                ' Carries the radius for the next arc from one iteration to the next.
                Dim PreviousLongestRadius As Double

                For i As Integer = 0 To SourceBrabeRens.GetUpperBound(0)
                    Dim IncludeComponent As Boolean = True
                    ' A point is skipped when the previous gap is shorter than the radius it would
                    ' need. Skipping updates neither carried value, so the same test fails again
                    ' and every later point is skipped too.
                    If i > 0 Then
                        If PreviousCenterDimension.Magnitude < PreviousLongestRadius Then
                            IncludeComponent = False
                        End If
                    End If

                    If IncludeComponent Then
                        Dim NewRadiusComponent As New RadiusComponent
                        Dim CenterDimension As New VectorComponent
                        Dim StartAngleOffset As New VectorComponent
                        Dim EndAngleOffset As New VectorComponent

                        'Test for first, last or in-between
                        Select Case i
                            ' First arc: its angles face away from the next centre and toward it,
                            ' each offset half the gap long.
                            Case 0
                                CenterDimension.GenerateFromStartPointEndPoint(SourceBrabeRens(i), SourceBrabeRens(i + 1))
                                StartAngleOffset.GenerateFromMagnitudeAndDirection(CenterDimension.Magnitude / 2, CenterDimension.Direction + Math.PI)
                                EndAngleOffset.GenerateFromMagnitudeAndDirection(CenterDimension.Magnitude / 2, CenterDimension.Direction)
                                PreviousLongestRadius = CenterDimension.Magnitude / 2 + RadiiOffset
                            ' Last arc: both angles come from the previous gap's direction, since
                            ' there is no next centre.
                            Case SourceBrabeRens.GetUpperBound(0)
                                StartAngleOffset.GenerateFromMagnitudeAndDirection(PreviousLongestRadius, PreviousCenterDimension.Direction + Math.PI)
                                EndAngleOffset.GenerateFromMagnitudeAndDirection(PreviousLongestRadius, PreviousCenterDimension.Direction)
                            ' Middle arc: it starts facing back along the previous gap and ends
                            ' facing the next centre.
                            Case Else
                                CenterDimension.GenerateFromStartPointEndPoint(SourceBrabeRens(i), SourceBrabeRens(i + 1))
                                StartAngleOffset.GenerateFromMagnitudeAndDirection(PreviousLongestRadius, PreviousCenterDimension.Direction + Math.PI)
                                EndAngleOffset.GenerateFromMagnitudeAndDirection(PreviousLongestRadius, CenterDimension.Direction)


                        End Select

                        ' A carried radius of zero or less makes no arc; the next radius is then
                        ' the whole next gap, and PreviousCenterDimension keeps the last gap that
                        ' did produce an arc.
                        If PreviousLongestRadius > 0 Then
                            NewRadiusComponent.BrabeRen = SourceBrabeRens(i)
                            NewRadiusComponent.Radius = PreviousLongestRadius

                            'Check for inverting
                            If InvertCurves Then
                                If i Mod 2 <> 0 Then
                                    If EndAngleOffset.AbsoluteDirection < StartAngleOffset.AbsoluteDirection Then
                                        NewRadiusComponent.StartAngle = StartAngleOffset.AbsoluteDirection
                                        NewRadiusComponent.EndAngle = System.Math.PI * 2 + EndAngleOffset.AbsoluteDirection
                                    Else
                                        NewRadiusComponent.StartAngle = StartAngleOffset.AbsoluteDirection
                                        NewRadiusComponent.EndAngle = EndAngleOffset.AbsoluteDirection
                                    End If
                                Else
                                    If EndAngleOffset.AbsoluteDirection > StartAngleOffset.AbsoluteDirection Then
                                        NewRadiusComponent.StartAngle = StartAngleOffset.AbsoluteDirection
                                        NewRadiusComponent.EndAngle = System.Math.PI * 2 + EndAngleOffset.AbsoluteDirection
                                    Else
                                        NewRadiusComponent.StartAngle = StartAngleOffset.AbsoluteDirection
                                        NewRadiusComponent.EndAngle = EndAngleOffset.AbsoluteDirection
                                    End If
                                End If
                            Else
                                If i Mod 2 = 0 Then
                                    If EndAngleOffset.AbsoluteDirection < StartAngleOffset.AbsoluteDirection Then
                                        NewRadiusComponent.StartAngle = StartAngleOffset.AbsoluteDirection
                                        NewRadiusComponent.EndAngle = System.Math.PI * 2 + EndAngleOffset.AbsoluteDirection
                                    Else
                                        NewRadiusComponent.StartAngle = StartAngleOffset.AbsoluteDirection
                                        NewRadiusComponent.EndAngle = EndAngleOffset.AbsoluteDirection
                                    End If
                                Else
                                    If EndAngleOffset.AbsoluteDirection > StartAngleOffset.AbsoluteDirection Then
                                        NewRadiusComponent.StartAngle = StartAngleOffset.AbsoluteDirection
                                        NewRadiusComponent.EndAngle = System.Math.PI * 2 + EndAngleOffset.AbsoluteDirection
                                    Else
                                        NewRadiusComponent.StartAngle = StartAngleOffset.AbsoluteDirection
                                        NewRadiusComponent.EndAngle = EndAngleOffset.AbsoluteDirection
                                    End If
                                End If
                            End If

                            ' The caller's StartAngle and EndAngle replace the computed angles
                            ' only at the two ends of the chain; with at least two points, index 0
                            ' is never also the last.
                            If i = 0 Then
                                NewRadiusComponent.StartAngle = StartAngle
                            ElseIf i = SourceBrabeRens.GetUpperBound(0) Then
                                NewRadiusComponent.EndAngle = EndAngle
                            End If

                            ' The next radius is what remains of this gap; the value set on the
                            ' last point is not read again.
                            PreviousLongestRadius = CenterDimension.Magnitude - NewRadiusComponent.Radius


                            ReturnList.Add(NewRadiusComponent)

                            ' Only arcs actually made update the previous gap used by the skip
                            ' test and by the next arc's start angle.
                            PreviousCenterDimension = CenterDimension

                        Else
                            PreviousLongestRadius = CenterDimension.Magnitude
                        End If

                    End If

                Next

            End If


            Return ReturnList.ToArray

        End Function

        ''' <summary>
        ''' Forwards to the six-argument overload with 0 and 0 for the two numeric arguments,
        ''' TraversingRadiusSpecificationTypes.NotSpecified and False.
        ''' </summary>
        Public Shared Function GenerateUniformTraversingCurveList(ByVal ReferenceLine As LineComponent, ByVal Frequency As Integer) As RadiusComponent()

            Return GenerateUniformTraversingCurveList(ReferenceLine, Frequency, 0, 0, TraversingRadiusSpecificationTypes.NotSpecified, False)

        End Function

#End Region

    End Class

End Class
