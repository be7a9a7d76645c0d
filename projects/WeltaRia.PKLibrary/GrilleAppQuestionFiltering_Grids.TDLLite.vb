' Holds geometry helpers and plain data types for grille layout. TDLLite tests whether points fall
' on line or arc segments, computes direction angles in radians in the range [0, 2π), builds an
' offset shape from its DLO and CNC segments, and orders instances by their lowest, then leftmost,
' segment endpoint. The angle helpers feed the on-line and on-arc tests, and each of those tests
' compares within its own small tolerance. The point comparer and CompareTo apply the same tie
' rule, so sorting points and sorting TDLLite instances agree. HubSettings fills a HubValues
' object from attribute lookups, which return empty unless its window and that window's Grilleapp
' are set.
Imports System.Drawing
Imports WeltaRia
Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

#Region "Properties"
    Partial Public Class TDLLite
        Implements IComparable(Of TDLLite)
        ''' <summary>
        ''' Selects the ordering used by SortPointsLeftToRightBottomToTop. Inside TDLLite, this
        ''' nested enum is the one that the unqualified name eSortOrder resolves to, not the outer
        ''' enum of the same name.
        ''' </summary>
        Public Enum eSortOrder

            LeftToRightBottomToTop

        End Enum
        ''' <summary>
        ''' Orders points so the lowest Y comes first and, among points whose Y values match within
        ''' 0.0000125, the smaller X comes first. GetTDLBottomLeftCorner relies on this order to
        ''' pick the first point.
        ''' </summary>
        Public Class SortPointsLeftToRightBottomToTop
            Implements IComparer(Of System.Drawing.PointF)


            ''' <summary>
            ''' Fixed at construction; Compare branches on it for every pair it compares.
            ''' </summary>
            Private _eSortOrder As eSortOrder


            Public Sub New(ByVal SortOrder As eSortOrder)
                _eSortOrder = SortOrder
            End Sub
            ''' <summary>
            ''' Any sort order other than LeftToRightBottomToTop falls through the Select and
            ''' returns the function's default of 0. Example: (3,1) against (1,5) takes the
            ''' X-greater branch; the Y values differ and 1 &lt; 5, so the result is -1 and (3,1)
            ''' sorts first.
            ''' </summary>
            Public Function Compare(MyPoint As PointF, ComparePoint As PointF) As Integer Implements System.Collections.Generic.IComparer(Of PointF).Compare

                Select Case _eSortOrder
                    Case eSortOrder.LeftToRightBottomToTop
                        ' Points within 0.0000125 on both axes count as equal, so near-duplicate
                        ' endpoints do not get an arbitrary order.
                        If Math.Abs(MyPoint.X - ComparePoint.X) < 0.0000125 AndAlso Math.Abs(ComparePoint.Y - MyPoint.Y) < 0.0000125 Then
                            Compare = 0
                        ElseIf MyPoint.X < ComparePoint.X Then
                            ' With the Y values tied, the smaller X decides, so this point goes
                            ' first.
                            If Math.Abs(ComparePoint.Y - MyPoint.Y) < 0.0000125 Then
                                Compare = -1
                            ElseIf MyPoint.Y < ComparePoint.Y Then
                                Compare = -1
                            Else
                                Compare = 1
                            End If
                        ElseIf Math.Abs(ComparePoint.Y - MyPoint.Y) < 0.0000125 Then
                            Compare = 1
                        ElseIf MyPoint.Y < ComparePoint.Y Then
                            Compare = -1
                        Else
                            Compare = 1
                        End If

                End Select


            End Function

        End Class
#Region "Methods"
        ''' <summary>
        ''' Returns True when pnt lies along oLS, allowing for rounding. It first compares the
        ''' direction from the segment start to the end with the direction from the segment start to
        ''' pnt. If the two match, it checks pnt against the segment's bounding box widened by
        ''' CunningHam. If they do not match, it accepts pnt only when pnt coincides with either
        ''' endpoint according to ComparePointF.
        ''' </summary>
        Private Function IsPointOnLine(ByVal pnt As PointF, ByVal oLS As LineSegment) As Boolean
            Dim blnLineIntersect As Boolean

            ' The angle tolerance is 0.0001 of a full turn, because the angle difference below is
            ' divided by 2π before it is compared.
            Dim UltraTolerance As Single = 0.1 / 1000
            Dim CunningHam As Single
            Dim TempStartX As Single, TempStartY As Single, TempEndX As Single, TempEndY As Single
            Dim TempLowerLeftY As Single
            Dim TempLowerLeftX As Single
            Dim oCentertoCenterLine As LineSegment
            Dim oLSSlope As Single, oLSPointSlope As Single
            Dim oAngle As Single
            Dim tempAngle As Single
            Dim LineStartAtStart As Single
            Dim LineStartAtEnd As Single
            Dim EndLineAtStart As Single
            Dim EndLineAtEnd As Single
            ' The bounding-box margin is 0.002 on each side, so a point slightly past an endpoint
            ' still counts as on the line.
            CunningHam = 2.0 / 1000
            blnLineIntersect = False
            ' Runs from the segment start to the tested point. When pnt equals the start, this
            ' line has zero length and its angle comes out as 3π/2, so the endpoint test below
            ' must catch that case.
            oCentertoCenterLine = New LineSegment(oLS.StartX, oLS.StartY, pnt.X, pnt.Y)
            oLSSlope = oLS.CalculateSlope
            oLSPointSlope = oCentertoCenterLine.CalculateSlope

            oAngle = GetAnAngle(New PointF(oLS.StartX, oLS.StartY), New PointF(oLS.EndX, oLS.EndY))
            tempAngle = GetAnAngle(New PointF(oCentertoCenterLine.StartX, oCentertoCenterLine.StartY), New PointF(oCentertoCenterLine.EndX, oCentertoCenterLine.EndY))
            LineStartAtStart = oLS.StartX - oLS.EndX
            LineStartAtEnd = oLS.StartY - oLS.EndY
            EndLineAtStart = oLS.StartX - pnt.X
            EndLineAtEnd = oLS.StartY - pnt.Y
            TempLowerLeftX = oLS.EndX - pnt.X
            TempLowerLeftY = oLS.EndY - pnt.Y
            ' Accepts pnt when the two angles agree, or when they differ by almost a full turn,
            ' which covers angles just above 0 and just below 2π. A point behind the start lies at
            ' about half a turn and is rejected here. Example: segment (0,0)-(2,2) and point (1,1)
            ' both give π/4, so the difference is 0 and the box check runs.
            If (Math.Abs(1 - Math.Abs(((oAngle - tempAngle) / (2 * Math.PI)))) < UltraTolerance) Or Math.Abs((oAngle - tempAngle) / (2 * Math.PI)) < UltraTolerance Then
                ' Orders the X and Y bounds so the box test below works whichever way the segment
                ' was drawn.
                TempStartX = oLS.StartX
                TempEndX = oLS.EndX
                If oLS.StartX > oLS.EndX Then
                    TempStartX = oLS.EndX
                    TempEndX = oLS.StartX
                End If
                TempStartY = oLS.StartY
                TempEndY = oLS.EndY
                If oLS.StartY > oLS.EndY Then
                    TempStartY = oLS.EndY
                    TempEndY = oLS.StartY
                End If
                ' Example: a segment spanning X 0..2 accepts pnt.X from -0.002 to 2.002, exclusive
                ' at both ends.
                If (TempStartX - CunningHam < pnt.X) And (TempEndX + CunningHam > pnt.X) And (TempStartY - CunningHam < pnt.Y) And (TempEndY + CunningHam > pnt.Y) Then
                    blnLineIntersect = True
                End If
            ElseIf (ComparePointF(pnt, New PointF(oLS.StartX, oLS.StartY)) = 0) Or (ComparePointF(pnt, New PointF(oLS.EndX, oLS.EndY)) = 0) Then
                blnLineIntersect = True
            End If


            Return blnLineIntersect
        End Function
        ''' <summary>
        ''' Compares two points to see if they are the same
        ''' </summary>
        ''' <param name="point1"></param>
        ''' <param name="point2"></param>
        ''' <returns>
        ''' <para>0 if they are the same</para>
        ''' <para>1 if the X values differ</para>
        ''' <para>-1 if only the Y values differ</para>
        ''' </returns>
        ''' <remarks></remarks>
        Private Function ComparePointF(ByVal point1 As Drawing.PointF, ByVal point2 As Drawing.PointF) As Integer
            ' Each axis uses the tolerance 0.015625. Example: (1,1) against (1.01,2) gives an X
            ' difference of 0.01, which is within tolerance, and a Y difference of 1, which is
            ' not, so the result is -1.
            ComparePointF = 0
            Dim UltraFineTolerance As Single = 0.015625
            Dim X2 As Single = Math.Abs(point1.X - point2.X)
            Dim Y2 As Single = Math.Abs(point1.Y - point2.Y)
            If X2 <= UltraFineTolerance And Y2 <= UltraFineTolerance Then
                ComparePointF = 0
            ElseIf X2 > UltraFineTolerance Then
                ComparePointF = 1
            Else
                ComparePointF = -1
            End If
        End Function
        ''' <summary>
        ''' The PointF overload delegates to IsPointOnRadius, which uses its own distance tolerance
        ''' of 0.001; the Point overload below uses a separate method.
        ''' </summary>
        Private Function IsPointOnArc(ByVal RadSeg As RadiusSegment, ByVal oPoint As Drawing.PointF) As Boolean

            Return IsPointOnRadius(oPoint, RadSeg)
        End Function
        ''' <summary>
        ''' First checks that the point lies at the arc's radius, comparing values rounded to 5
        ''' places within 0.0001. It then checks that the point's angle lies between StartAngle and
        ''' StartAngle + EndAngle, so EndAngle acts as the sweep.
        ''' </summary>
        Private Function IsPointOnArc(ByVal RadSeg As RadiusSegment, ByVal oPoint As Point) As Boolean
            Dim pointRadius As Double
            Dim bPointOnArc As Boolean = False
            Dim Tolerance As Double = 0.0001
            Dim EndAngle As Double, StartAngle As Double

            pointRadius = Math.Sqrt(Math.Pow(RadSeg.CenterX - oPoint.X, 2) + Math.Pow(RadSeg.CenterY - oPoint.Y, 2))

            ' Rounds to 6 and then 5 places before subtracting, so tiny floating differences in
            ' the radius do not reject a point.
            If Math.Abs(Math.Round(Math.Round(pointRadius, 6), 5) - Math.Round(Math.Round(RadSeg.Radius, 6), 5)) <= Tolerance Then
                Dim TempAngle As Double
                TempAngle = GetAngle(RadSeg.CenterX, RadSeg.CenterY, oPoint.X, oPoint.Y)
                StartAngle = RadSeg.StartAngle
                EndAngle = RadSeg.EndAngle
                ' A negative sweep is rewritten as a positive sweep that ends at the old start.
                ' Example: Start=1 and End=-0.5 become Start=0.5 and End=0.5, so the valid range
                ' is [0.5, 1.0]. A start that falls below 0 is wrapped into [0, 2π).
                If EndAngle < 0 Then
                    StartAngle = StartAngle + EndAngle
                    EndAngle = Math.Abs(EndAngle)
                    If StartAngle < 0 Then StartAngle = StartAngle + 2 * Math.PI
                End If
                If Math.Round(Math.Round(TempAngle, 6), 5) >= Math.Round(Math.Round(StartAngle, 6), 5) - Tolerance Then
                    If Math.Round(Math.Round(TempAngle, 6), 5) <= Math.Round(Math.Round(StartAngle + EndAngle, 6), 5) + Tolerance Then
                        bPointOnArc = True
                    End If
                Else
                    ' A point angle below the start gets one more try a full turn higher, which
                    ' catches arcs whose range passes 2π. Example: Start=5.5 and End=1.5 accept an
                    ' angle of 0.3 as 6.58.
                    TempAngle = TempAngle + 2 * Math.PI
                    If Math.Round(Math.Round(TempAngle, 6), 5) >= Math.Round(Math.Round(StartAngle, 6), 5) - Tolerance Then
                        If Math.Round(Math.Round(TempAngle, 6), 5) <= Math.Round(Math.Round(StartAngle + EndAngle, 6), 5) + Tolerance Then
                            bPointOnArc = True
                        End If
                    End If
                End If
            End If

            Return bPointOnArc
        End Function
        ''' <summary>
        ''' Gives the direction angle of a segment from its start to its end.
        ''' </summary>
        Private Function GetAngle(ByVal oLine As LineSegment) As Double
            Return GetAngle(oLine.StartX, oLine.StartY, oLine.EndX, oLine.EndY)
        End Function

        ''' <summary>
        ''' Uses the bar's drawn coordinates, not its model coordinates.
        ''' </summary>
        Private Function GetAngle(ByVal oGB As GrilleBar) As Double
            Return GetAngle(oGB.DrawStartX, oGB.DrawStartY, oGB.DrawEndX, oGB.DrawEndY)
        End Function
        ''' <summary>
        ''' Returns the direction of start→end in radians in [0, 2π). Starts that match the end's X
        ''' to 8 places count as vertical: π/2 when going up, otherwise 3π/2, and identical points
        ''' also give 3π/2. Otherwise it takes atan of the absolute slope and places it in a
        ''' quadrant. Example: (0,0)→(-1,-1) gives atan(1)=π/4, start X &gt; end X and start Y not
        ''' below end Y, so the result is π+π/4 = 5π/4.
        ''' </summary>
        Private Function GetAngle(ByVal TempStartX As Single, ByVal TempStartY As Single, ByVal TempEndX As Single, ByVal TempEndY As Single) As Double
            Dim curAng As Double
            Const OneEightyDegrees As Double = Math.PI
            If Math.Round(TempStartX, 8) = Math.Round(TempEndX, 8) Then
                If TempStartY < TempEndY Then
                    curAng = (OneEightyDegrees) / 2
                Else
                    curAng = (3 * (OneEightyDegrees)) / 2
                End If
            Else

                curAng = (Math.Atan(Math.Abs((TempStartY - TempEndY) / (TempStartX - TempEndX))))

                If TempStartX < TempEndX Then
                    If TempStartY < TempEndY Then
                        curAng = curAng
                    Else
                        curAng = (2 * OneEightyDegrees) - curAng
                    End If
                ElseIf TempStartY < TempEndY Then
                    curAng = OneEightyDegrees - curAng
                Else
                    curAng = OneEightyDegrees + curAng
                End If
            End If
            ' Folds any full-turn overshoot back into [0, 2π).
            While curAng >= 2 * OneEightyDegrees
                curAng = curAng - (2 * OneEightyDegrees)
            End While
            GetAngle = curAng
        End Function
        ''' <summary>
        ''' Returns True when pnt lies within 0.001 of the radius from the center and its angle
        ''' falls in the arc's span. The span runs from StartAngle to StartAngle + EndAngle, padded
        ''' by 0.00001.
        ''' </summary>
        Private Function IsPointOnRadius(ByVal pnt As PointF, ByVal oRS1 As RadiusSegment) As Boolean
            Dim blnRadiusContainsPoint As Boolean = True
            Dim RadAngle As Single
            Dim SideOneEndAngle As Single
            Dim CenterToCenterDistance As Single
            RadAngle = GetAnAngle(New PointF(oRS1.CenterX, oRS1.CenterY), pnt)
            ' The far edge of the span; EndAngle is added to the start as a sweep.
            SideOneEndAngle = oRS1.EndAngle + oRS1.StartAngle
            Dim Tolerance As Single = 0.00001
            Dim TempAngle As Single = 0
            CenterToCenterDistance = (Math.Sqrt(Math.Pow(pnt.X - oRS1.CenterX, 2) + Math.Pow(pnt.Y - oRS1.CenterY, 2)))
            If Math.Abs(CenterToCenterDistance - oRS1.Radius) <= 0.001 Then


                ' Tests the raw angle and then its -2π and +2π copies, so a span that crosses 0 or
                ' 2π still matches. Example: Start=5.5 and End=1.5 cover [5.5, 7.0]; a point at
                ' 0.3 fails as 0.3 and as -5.98, then passes as 6.58.
                For i As Integer = 0 To 2
                    If i = 0 Then
                        TempAngle = RadAngle
                    End If
                    If i = 1 Then
                        TempAngle = RadAngle - 2 * Math.PI
                    End If
                    If i = 2 Then
                        TempAngle = RadAngle + 2 * Math.PI
                    End If
                    ' Resets on each pass, so only the copy being tested decides the result of
                    ' that pass.
                    blnRadiusContainsPoint = True
                    If oRS1.EndAngle > 0 Then
                        If SideOneEndAngle < oRS1.StartAngle Then
                            If (TempAngle - Tolerance > SideOneEndAngle) And (TempAngle + Tolerance < oRS1.StartAngle) Then
                                blnRadiusContainsPoint = False
                            End If
                        ElseIf TempAngle + Tolerance < oRS1.StartAngle Or TempAngle - Tolerance > SideOneEndAngle Then
                            blnRadiusContainsPoint = False
                        End If
                    ElseIf SideOneEndAngle < oRS1.StartAngle Then
                        If (TempAngle + Tolerance < SideOneEndAngle) Or (TempAngle - Tolerance > oRS1.StartAngle) Then
                            blnRadiusContainsPoint = False
                        End If
                    End If

                    If blnRadiusContainsPoint Then
                        Exit For
                    End If
                Next
            Else
                ' Points off the radius are rejected without any angle test.
                blnRadiusContainsPoint = False
            End If

            Return blnRadiusContainsPoint
        End Function


        ''' <summary>
        ''' A Single-precision twin of GetAngle, used by IsPointOnLine and IsPointOnRadius. It
        ''' treats X values equal to 5 places as vertical and uses a Single approximation of π, so
        ''' results can differ from GetAngle in the last digits.
        ''' </summary>
        Private Function GetAnAngle(ByVal startpt As Drawing.PointF, ByVal endpt As Drawing.PointF) As Single
            Dim Pi As Single = 3.1415926535
            GetAnAngle = 0
            If Math.Round(startpt.X, 5) = Math.Round(endpt.X, 5) Then
                If startpt.Y < endpt.Y Then
                    GetAnAngle = Pi / 2
                Else
                    GetAnAngle = 3 * Pi / 2
                End If
            Else

                GetAnAngle = Math.Atan(Math.Abs((startpt.Y - endpt.Y) / (startpt.X - endpt.X)))
                If startpt.X < endpt.X Then
                    If startpt.Y < endpt.Y Then
                    Else
                        GetAnAngle = 2 * Pi - GetAnAngle
                    End If
                ElseIf startpt.Y < endpt.Y Then
                    GetAnAngle = Pi - GetAnAngle
                Else
                    GetAnAngle = Pi + GetAnAngle
                End If
            End If
            While GetAnAngle >= 2 * Pi
                GetAnAngle -= 2 * Pi
            End While
            If GetAnAngle < 2 * Math.PI And GetAnAngle > 6.2827489748665867 Then
                GetAnAngle = 0
            End If
        End Function

        ''' <summary>
        ''' Builds m_ADP only when there is at least one DLO or CNC segment; otherwise m_ADP keeps
        ''' whatever it held before.
        ''' </summary>
        Friend Sub BuildADP()
            If DLOSegments.Count > 0 OrElse CNCSegments.Count > 0 Then
                Dim MyComponents As System.Collections.Generic.List(Of IComponent)
                Dim NewComponents() As IComponent
                Dim oSeg As ISegment
                Dim UnionDrawingADP As GeneralShapeParametric
                Dim TDLLiteComponents(DLOSegments.Count + CNCSegments.Count - 1) As CompSegment
                UnionDrawingADP = New GeneralShapeParametric
                MyComponents = New System.Collections.Generic.List(Of IComponent)

                ' Converts line and radius segments into components; segments of any other type
                ' are left out of the shape. DLO segments are added before CNC segments.
                For Each oSeg In DLOSegments
                    Select Case oSeg.SegmentType
                        Case SegmentTypes.Line
                            MyComponents.Add(New LineComponent(CType(oSeg, LineSegment)))
                        Case SegmentTypes.Radius
                            MyComponents.Add(New RadiusComponent(CType(oSeg, RadiusSegment), True))
                    End Select
                Next
                For Each oSeg In CNCSegments
                    Select Case oSeg.SegmentType
                        Case SegmentTypes.Line
                            MyComponents.Add(New LineComponent(CType(oSeg, LineSegment)))
                        Case SegmentTypes.Radius
                            MyComponents.Add(New RadiusComponent(CType(oSeg, RadiusSegment), True))
                    End Select
                Next
                ' The components are sorted clockwise and the shape's properties are recalculated
                ' before offsetting, so the offset works from a consistently ordered outline.
                UnionDrawingADP.Components.AddRange(MyComponents)
                UnionDrawingADP.SortComponentsClockwise()
                UnionDrawingADP.RecalcuatePropertiesFromComponents()

                ' Replaces the shape with its offset version using Offsets, then regenerates
                ' components from that new shape.
                UnionDrawingADP = UnionDrawingADP.GenerateOffsetShape(Offsets, True)
                UnionDrawingADP.GenerateComponentsFromShape()
                ' Shifts the components by the left-side and bottom offsets and swaps them in,
                ' then recalculates the properties so they match the moved components.
                NewComponents = UnionDrawingADP.GetTranslatedComponents(Offsets.LeftSideOffset, Offsets.BottomOffset)
                UnionDrawingADP.Components.Clear()
                UnionDrawingADP.Components.AddRange(NewComponents)
                UnionDrawingADP.RecalcuatePropertiesFromComponents()
                m_ADP = UnionDrawingADP
            End If
        End Sub
        ''' <summary>
        ''' Gathers the start and end points of every DLO and CNC segment of TDL and returns the
        ''' first point in comparer order: lowest Y, with ties within 0.0000125 going to the smaller
        ''' X. Example: (0,5), (3,1) and (1,1) give (1,1). With no segments, the unassigned PointF
        ''' is returned as (0,0).
        ''' </summary>
        Public Function GetTDLBottomLeftCorner(ByVal TDL As GrilleAppQuestionFiltering_Grids.TDLLite) As PointF
            Dim TempSegmentList As New SegmentList
            TempSegmentList.AddRange(TDL.DLOSegments)
            TempSegmentList.AddRange(TDL.CNCSegments)
            Dim PointList As New List(Of PointF)
            Dim CurrentPoint As PointF
            Dim iEmptyList As Short
            For Each iSegment As ISegment In TempSegmentList
                PointList.Add(iSegment.GetStartPoint)
                PointList.Add(iSegment.GetEndPoint)
            Next
            PointList.Sort(New SortPointsLeftToRightBottomToTop(eSortOrder.LeftToRightBottomToTop))
            If PointList.Count > 0 Then
                CurrentPoint = PointList(0)
            Else
                iEmptyList = 0
            End If

            Return CurrentPoint
        End Function

        ''' <summary>
        ''' Orders TDLLite instances by their corners from GetTDLBottomLeftCorner, using the same
        ''' tie rule as SortPointsLeftToRightBottomToTop. Sorting a list of them therefore puts the
        ''' lowest, then leftmost, first. A Nothing argument throws instead of sorting first or
        ''' last.
        ''' </summary>
        Public Function CompareTo(ByVal other As GrilleAppQuestionFiltering_Grids.TDLLite) As Integer Implements System.IComparable(Of GrilleAppQuestionFiltering_Grids.TDLLite).CompareTo
            If other Is Nothing Then
                Throw New Exception(String.Format("Unable to compare a null to TDLLite"))
            Else
                Dim SearchPT As PointF = GetTDLBottomLeftCorner(other)
                Dim TDLPT As PointF = GetTDLBottomLeftCorner(Me)
                If Math.Abs(TDLPT.X - SearchPT.X) < 0.0000125 AndAlso Math.Abs(SearchPT.Y - TDLPT.Y) < 0.0000125 Then
                    Return 0
                ElseIf TDLPT.X < SearchPT.X Then
                    If Math.Abs(SearchPT.Y - TDLPT.Y) < 0.0000125 Then
                        Return -1
                    ElseIf TDLPT.Y < SearchPT.Y Then
                        Return -1
                    Else
                        Return 1
                    End If
                Else
                    If Math.Abs(SearchPT.Y - TDLPT.Y) < 0.0000125 Then
                        Return 1
                    ElseIf TDLPT.Y < SearchPT.Y Then
                        Return -1
                    Else
                        Return 1
                    End If
                End If
            End If
        End Function
#End Region

    End Class
#End Region

    ''' <summary>
    ''' Gathers the inputs for a standard hub lookup and stores the numeric results in HubValues.
    ''' ValidStandardHub records whether any lookup produced a usable value.
    ''' </summary>
    Public Class HubSettings
        Public GDT As String
        Public NumberOfSpokes As Single
        Public HubType As String
        Public NumberOfRadius As Single
        Public RadiusBarType As String
        Private _ValidStandardHub As Boolean
        Public ExtraLookupParam As String
        Public window As AWindow
        Public oGlass As Glass


#Region "Properties"

        Private _HubShape As WindowTypes
        Private _HubValues As GrilleAppQuestionFiltering_Grids.HubValues
        Private _HubSizes As List(Of Single)
        Public DivWidth As Single
        Public DivStartX As Single
        Public DivStartY As Single
        Public DivHeight As Single
        Public Property HubShape() As WindowTypes

            Get
                ' Comparing an enum with Nothing tests for its default (zero) member. While the
                ' stored shape is that member and a glass exists, the glass shape is copied in and
                ' kept.
                If _HubShape = Nothing AndAlso oGlass IsNot Nothing Then
                    _HubShape = oGlass.GlassShape
                End If
                Return _HubShape
            End Get
            Set(ByVal value As WindowTypes)
                _HubShape = value
            End Set
        End Property
        Public Property ValidStandardHub() As Boolean
            Get
                Return _ValidStandardHub
            End Get
            Set(ByVal value As Boolean)
                _ValidStandardHub = value
            End Set
        End Property

        Public Property HubValues() As GrilleAppQuestionFiltering_Grids.HubValues
            Get
                ' Created on first read, so callers and LookupStandardHubSettings can write fields
                ' without checking for Nothing.
                If _HubValues Is Nothing Then
                    _HubValues = New GrilleAppQuestionFiltering_Grids.HubValues
                End If
                Return _HubValues
            End Get
            Set(ByVal Value As GrilleAppQuestionFiltering_Grids.HubValues)
                _HubValues = Value
            End Set
        End Property

#End Region
        Sub New(ByVal oWindow As AWindow, ByVal CurrentGlass As Glass)
            window = oWindow
            oGlass = CurrentGlass
        End Sub
#Region "Methods"
        ''' <summary>
        ''' Looks up one named attribute. The category is built as "GAI &lt;GAI&gt;, &lt;shape&gt;",
        ''' with ", &lt;ExtraLookupParam&gt;" appended when that is non-empty. The condition is
        ''' "&lt;BarThickness&gt; Bar Thickness". When the window or its Grilleapp is Nothing, no
        ''' lookup runs, ReturnVal stays Nothing, and the Len check returns an empty string.
        ''' </summary>
        Private Function LookupStandardHubSetting(ByVal HubSetting As String) As String
            Dim CalGrids As String = "252"
            Dim LookupAttributeString As String = HubSetting
            Dim Category As String = "-"
            Dim Condition As String = "-"

            Dim ReturnVal As String
            If window IsNot Nothing Then
                If window.Grilleapp IsNot Nothing Then
                    Category = "GAI " & window.Grilleapp.GAI & ", " & HubShape.ToString
                    If Len(ExtraLookupParam) > 0 Then
                        Category = Category & ", " & ExtraLookupParam
                    End If
                    Condition = window.Grilleapp.BarThickness.ToString & " Bar Thickness"
                    ReturnVal = window.DataAccess.LookupAttribute(LookupAttributeString, Category, Condition, CalGrids)
                End If
            End If
            If Len(ReturnVal) > 0 Then
                Return ReturnVal
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Picks the attribute names the current HubShape needs, looks each one up, and stores each
        ''' non-empty, numeric, positive result into HubValues through implicit string-to-Single
        ''' conversion. ValidStandardHub becomes True once any value is stored and is not reset to
        ''' False here.
        ''' </summary>
        Public Function LookupStandardHubSettings()
            Dim LookupAttributeStringList As New List(Of String)
            Dim HubSetting As String

            'Pull Hub Values
            Select Case HubShape
                Case WindowTypes.HalfRound, WindowTypes.Round
                    LookupAttributeStringList.Add("StandardHubWidth")
                    LookupAttributeStringList.Add("StandardHubHeight")
                Case WindowTypes.HalfEllipse, WindowTypes.Oval
                    LookupAttributeStringList.Add("StandardHubWidth")
                    LookupAttributeStringList.Add("StandardHubMnrRadius")
                    LookupAttributeStringList.Add("StandardHubMjrRadius")
                    LookupAttributeStringList.Add("StandardHubHeight")
                Case WindowTypes.Tri
                    LookupAttributeStringList.Add("StandardHubWidth")
                    LookupAttributeStringList.Add("StandardHubHeight")
                ' Any shape not listed above falls here and needs only the width.
                Case Else ' Rectangle and Arch
                    LookupAttributeStringList.Add("StandardHubWidth")
            End Select

            For Each HubSetting In LookupAttributeStringList
                Dim oLookupStandardHubReturnValue As String = LookupStandardHubSetting(HubSetting)
                If Len(oLookupStandardHubReturnValue) > 0 Then
                    If IsNumeric(oLookupStandardHubReturnValue) Then
                        ' A value of zero or less is ignored, so the matching HubValues field
                        ' keeps its previous value.
                        If CSng(oLookupStandardHubReturnValue) > 0 Then
                            Select Case HubSetting
                                Case "StandardHubSize", "StandardHubWidth"
                                    HubValues.CenterToCenterHubWidth = oLookupStandardHubReturnValue
                                    ValidStandardHub = True
                                Case "StandardHubHeight"
                                    HubValues.HubHeight = oLookupStandardHubReturnValue
                                    ValidStandardHub = True
                                Case "StandardHubMnrRadius"
                                    HubValues.MinorRadius = oLookupStandardHubReturnValue
                                    ValidStandardHub = True
                                Case "StandardHubMjrRadius"
                                    HubValues.MajorRadius = oLookupStandardHubReturnValue
                                    ValidStandardHub = True
                            End Select
                        End If
                    End If
                End If
            Next
        End Function
#End Region

    End Class
    ''' <summary>
    ''' Receives the numbers written by HubSettings.LookupStandardHubSettings; a field that no
    ''' lookup sets stays 0.
    ''' </summary>
    Public Class HubValues
        Public MinorRadius As Single
        Public MajorRadius As Single
        Public CenterToCenterHubWidth As Single
        Public HubHeight As Single

    End Class
    Public Enum DimOrient
        Horizontal
        Vertical
        Aligned
    End Enum
    Public Structure EndWorkTypes
        Public StartW As String
        Public EndW As String
    End Structure
    ''' <summary>
    ''' Explicit values 0, 1 and 2 keep these members stable if they are stored or compared as
    ''' integers.
    ''' </summary>
    Public Enum GATypes
        Interior = 0
        Internal = 1
        Exterior = 2
    End Enum
    Public Enum GrilleBOMTypes
        RunGrilleBOMs
        RunGrilleDimensionDrawing
        RunGrilleLimitations
        RunGrilleQAFiltering
        GetLiteCountInformation
    End Enum
    Public Structure GrilleDrawingSettingsStructure
        Public DrawGrilleDimensions As Boolean
        Public LayerName As String
    End Structure
    Public Enum HorizontalDimLocations
        Below
        Above
    End Enum

    ''' <summary>
    ''' Bundles the per-sub-unit counts of A lites, B lites and all lites together with its
    ''' GlassGrilleCNC.
    ''' </summary>
    Public Structure LiteCountStuff
        Public SubUnit As Window
        Public iNumberALites As Integer
        Public iNumberBLites As Integer
        Public iTotalNumberLites As Integer
        Public oGlassGrilleCNC As GlassGrilleCNC
    End Structure
    Public Enum NotchTypes
        FullNotch
        HalfNotchLeft
        HalfNotchRight
    End Enum
    Public Structure NumberOfNotches
        Public StraightStraight90 As Integer
        Public StraightStraightNon90 As Integer
        Public StraightRadius As Integer
        Public RadiusRadius As Integer
        Public StraightStraight90ButtJoint As Integer
        Public StraightStraightNon90ButtJoint As Integer
        Public StraightRadiusButtJoint As Integer

    End Structure

    ''' <summary>
    ''' Pairs each side's offset amount with an end-work type string for that same side.
    ''' </summary>
    Public Structure OffsetOrientation
        Public Sill As Single
        Public LeftSide As Single
        Public RightSide As Single
        Public Head As Single
        Public SillEndWorkType As String
        Public LeftSideEndWorkType As String
        Public RightSideEndWorkType As String
        Public HeadEndWorkType As String
    End Structure
    Public Enum ParseSettings
        ExtendVerticalThruHorizontal
        ExtendHorizontalThruVertical
        ExtendRadiusThruSpokes
        ParseBothHorzAndVertBars
        ParseNoBars
    End Enum
    Public Enum RadiusGrilleBarBOMType
        NA
        Radius
        Scallop
    End Enum

    ''' <summary>
    ''' The members use the spaced values 0, 5 and 10 rather than consecutive numbers.
    ''' </summary>
    Public Enum TDLGLassShape
        Rectangle = 0
        Polygon = 5
        Radius = 10
    End Enum

    ''' <summary>
    ''' Holds one GrilleSettings for each of the three positions named in GATypes.
    ''' </summary>
    Public Structure UnitsGrillesSettings
        Public InteriorGrilles As GrilleSettings
        Public InternalGrilles As GrilleSettings
        Public ExteriorGrilles As GrilleSettings
    End Structure

    Public Enum VerticalDimLocations
        Left
        Right
    End Enum

    ''' <summary>
    ''' Separate from TDLLite.eSortOrder; code inside TDLLite that writes eSortOrder without
    ''' qualification gets the nested enum, not this one.
    ''' </summary>
    Public Enum eSortOrder
        None = 0
        Ascending = 5
        descending = 10
    End Enum

End Class 'GrilleAppQuestionFiltering_Grids
