' Builds cross-section geometry for a set of drawing parametrics cut by a selection line. The
' abstract base's Recalculate gathers the components of every ADP in SelectionADPs. It intersects
' them with the selection segment and with two long rays that extend past the segment's start and
' end. Each group of hits is then ordered by distance from the selection line's start point. A
' nested event-args class and its event let a handler be asked for a cross section of a source ADP
' along a line, and a concrete subclass reuses the base unchanged.
Option Explicit On

Imports WeltaRia.Drawing

Public MustInherit Class ACrossSectionADP
    Inherits WeltaRia.PKLibrary.AAdvacnedDrawingParametric

#Region " Public Enumerations"
#End Region

#Region " Public Classes"

    ''' <summary>
    ''' Carries the source ADP and selection line to a RequiresADPCrossSection handler; both are
    ''' fixed at construction, while CrossSection is writable so a handler can hand a result back
    ''' through the same instance.
    ''' </summary>
    Public Class RequiresADPCrossSectionEventArgs
        Inherits EventArgs

        Private oSourceADP As AAdvacnedDrawingParametric = Nothing
        Private oSelectionLine As LineComponent = New LineComponent
        Private oCrossSection As ACrossSectionADP = Nothing

        Public Sub New(ByVal NewSourceADP As AAdvacnedDrawingParametric, ByVal NewSelectionLine As LineComponent)
            oSourceADP = NewSourceADP
            oSelectionLine = NewSelectionLine
        End Sub

        Public ReadOnly Property SourceADP() As AAdvacnedDrawingParametric
            Get
                Return oSourceADP
            End Get
        End Property

        Public ReadOnly Property SelectionLine() As LineComponent
            Get
                Return oSelectionLine
            End Get
        End Property

        ''' <summary>
        ''' Nothing until a handler assigns it; no code in this class sets it.
        ''' </summary>
        Public Property CrossSection() As ACrossSectionADP
            Get
                Return oCrossSection
            End Get
            Set(ByVal Value As ACrossSectionADP)
                oCrossSection = Value
            End Set
        End Property

    End Class

#End Region

#Region " Public Delegates"

    Public Delegate Sub RequiresADPCrossSectionEventHandler(ByVal sender As Object, ByVal e As RequiresADPCrossSectionEventArgs)

#End Region

#Region " Public Events"

    ''' <summary>
    ''' Raised through OnRequiresADPCrossSection, which builds a fresh args object for every raise.
    ''' </summary>
    Public Event RequiresADPCrossSection As RequiresADPCrossSectionEventHandler
    Public Delegate Sub RequiresADPToADPCrossSectionEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event RequiresADPToADPCrossSection As RequiresADPToADPCrossSectionEventHandler

#End Region

#Region " Private Variables"

    ''' <summary>
    ''' The cut line that every intersection is measured against; the property has no setter, so
    ''' this instance is never replaced after construction.
    ''' </summary>
    Private oSelectionLine As New LineComponent
    ''' <summary>
    ''' Input to Recalculate: callers fill this list directly, and every ADP in it has its
    ''' components intersected with the cut.
    ''' </summary>
    Private oSelectionADPs As New List(Of AAdvacnedDrawingParametric)

#End Region

#Region " Public Properties"

    Public ReadOnly Property SelectionLine() As LineComponent
        Get
            Return oSelectionLine
        End Get
    End Property

    Public ReadOnly Property SelectionADPs() As List(Of AAdvacnedDrawingParametric)
        Get
            Return oSelectionADPs
        End Get
    End Property

#End Region

#Region " Public Methods"

    Public Overrides Sub Recalculate(ByVal RecalculationSource As PKLibrary.AAdvacnedDrawingParametric, ByVal LastRecalculationSource As PKLibrary.AAdvacnedDrawingParametric, ByVal RecalculationDirection As PKLibrary.RecalculationDirections)

        Dim oAreaLine As LineComponent = Nothing
        Dim oAreaVector As VectorComponent = Nothing
        Dim oInverseAreaLine As LineComponent = Nothing
        Dim oReturnComponents As New List(Of IComponent)
        Dim oStartPoints As New List(Of PointD)
        Dim oEndPoints As New List(Of PointD)
        Dim oFinalPoints As New List(Of PointD)
        Dim oStartMagnitudes As New List(Of Double)
        Dim oEndMagnitudes As New List(Of Double)
        Dim oFinalMagnitudes As New List(Of Double)
        ' Maps each gathered component back to the ADP that owns it, so an intersection point can
        ' be traced to its ADP through the component recorded there.
        Dim oComponentsToADPs As New Dictionary(Of IComponent, AAdvacnedDrawingParametric)
        ' Keyed by intersection point and shared by all three intersection passes, so a point
        ' already hit in an earlier pass is only appended to, not measured again; for example, a
        ' hit exactly at the selection line's start found in pass one is not also listed as an end
        ' point.
        Dim oComponentsToIntersectPoints As New Dictionary(Of PointD, List(Of IComponent))
        ' Each magnitude dictionary maps a distance from SelectionLine.StartPoint back to its
        ' point, so the sorted distance lists can be turned into ordered point lists; two distinct
        ' points at the same distance in one pass would make Add throw.
        Dim oMagnitudesToStartPoints As New Dictionary(Of Double, PointD)
        Dim oMagnitudesToEndPoints As New Dictionary(Of Double, PointD)
        Dim oMagnitudesToFinalPoints As New Dictionary(Of Double, PointD)

        'get the areaVector (in the same direction as the selection line) and the area line (same as selection line)
        oAreaVector = SelectionLine.GetVector
        'move vector to infinity just to be REALLY SURE
        oAreaVector.GenerateFromMagnitudeAndDirection(99999, oAreaVector.Direction + Math.PI)
        'ad the area line from the vector
        oAreaLine = New LineComponent(SelectionLine.StartPoint, oAreaVector.GetDestinationPoint(SelectionLine.StartPoint), False)

        SelectionLine.GetVector.Magnitude = 99999
        'create the inverse area line ("other side" of the selection line)
        oAreaVector.GenerateFromMagnitudeAndDirection(99999, oAreaVector.Direction + Math.PI)
        ' The direction is flipped by pi a second time, which brings it back to the selection
        ' line's own direction: oAreaLine runs 99999 units backward from StartPoint and
        ' oInverseAreaLine runs 99999 units forward from EndPoint, together covering the line
        ' beyond both ends.
        oInverseAreaLine = New LineComponent(SelectionLine.EndPoint, oAreaVector.GetDestinationPoint(SelectionLine.EndPoint), False)

        ' Every component must be a LineComponent because of the loop variable's type, or the
        ' implicit cast throws; a component shared by two ADPs makes the dictionary Add throw on
        ' the duplicate key.
        For Each ADP As AAdvacnedDrawingParametric In SelectionADPs
            For Each Component As LineComponent In ADP.Components

                'add the component. 
                oReturnComponents.Add(Component)

                'add to dictionary
                oComponentsToADPs.Add(Component, ADP)

            Next

        Next

        'we have our adps, and their associated components
        'so now lets Get all the intersection points

        For Each Component As IComponent In oReturnComponents

            ' Pass one: hits on the selection segment itself become start points.
            For Each IntersectionPoint As PointD In SelectionLine.GetIntersectionPoints(Component)

                If Not oComponentsToIntersectPoints.ContainsKey(IntersectionPoint) Then

                    'create new ADP to Components keypair
                    oComponentsToIntersectPoints.Add(IntersectionPoint, New List(Of IComponent))

                    'add component to ADP
                    oComponentsToIntersectPoints(IntersectionPoint).Add(Component)

                    'add the the startmagnitudes
                    'create a vector from startpoint to this intersection point
                    Dim oTempMagVector As New VectorComponent
                    oTempMagVector.GenerateFromStartPointEndPoint(SelectionLine.StartPoint, IntersectionPoint)

                    oStartMagnitudes.Add(oTempMagVector.Magnitude)
                    oMagnitudesToStartPoints.Add(oTempMagVector.Magnitude, IntersectionPoint)

                Else
                    'add component to ADP
                    oComponentsToIntersectPoints(IntersectionPoint).Add(Component)

                End If

            Next

        Next

        'lets get the "other side" intersection components

        For Each Component As IComponent In oReturnComponents

            ' Pass two: hits on the ray behind the start become end points, still measured from
            ' SelectionLine.StartPoint.
            For Each IntersectionPoint As PointD In oAreaLine.GetIntersectionPoints(Component)

                If Not oComponentsToIntersectPoints.ContainsKey(IntersectionPoint) Then

                    'create new ADP to Components keypair
                    oComponentsToIntersectPoints.Add(IntersectionPoint, New List(Of IComponent))

                    'add component to ADP
                    oComponentsToIntersectPoints(IntersectionPoint).Add(Component)

                    'add to the end magnitudes
                    'create a vector from startpoint to this intersection point
                    Dim oTempMagVector As New VectorComponent
                    oTempMagVector.GenerateFromStartPointEndPoint(SelectionLine.StartPoint, IntersectionPoint)

                    oEndMagnitudes.Add(oTempMagVector.Magnitude)
                    oMagnitudesToEndPoints.Add(oTempMagVector.Magnitude, IntersectionPoint)

                Else
                    'add component to ADP
                    oComponentsToIntersectPoints(IntersectionPoint).Add(Component)

                End If

            Next

        Next

        For Each Component As IComponent In oReturnComponents

            ' Pass three: hits on the ray past the end become final points, measured from the same
            ' start point so all three lists share one scale.
            For Each IntersectionPoint As PointD In oInverseAreaLine.GetIntersectionPoints(Component)

                If Not oComponentsToIntersectPoints.ContainsKey(IntersectionPoint) Then

                    'create new ADP to Components keypair
                    oComponentsToIntersectPoints.Add(IntersectionPoint, New List(Of IComponent))

                    'add component to ADP
                    oComponentsToIntersectPoints(IntersectionPoint).Add(Component)

                    'add to the final magnitudes
                    'create a vector from startpoint to this intersection point
                    Dim oTempMagVector As New VectorComponent
                    oTempMagVector.GenerateFromStartPointEndPoint(SelectionLine.StartPoint, IntersectionPoint)

                    oFinalMagnitudes.Add(oTempMagVector.Magnitude)
                    oMagnitudesToFinalPoints.Add(oTempMagVector.Magnitude, IntersectionPoint)

                Else
                    'add component to ADP
                    oComponentsToIntersectPoints(IntersectionPoint).Add(Component)

                End If

            Next

        Next

        'sort the intersections by length
        oStartMagnitudes.Sort()

        ' Sorting the distances and mapping them back gives points ordered from nearest the start
        ' outward; hits at distances 7, 2 and 5 yield the points for 2, 5 and 7 in that order.
        For Each dblItem As Double In oStartMagnitudes
            oStartPoints.Add(oMagnitudesToStartPoints(dblItem))
        Next

        oEndMagnitudes.Sort()

        For Each dblItem As Double In oEndMagnitudes
            oEndPoints.Add(oMagnitudesToEndPoints(dblItem))
        Next

        oFinalMagnitudes.Sort()

        For Each dblItem As Double In oFinalMagnitudes
            oFinalPoints.Add(oMagnitudesToFinalPoints(dblItem))
        Next

        For i As Integer = 0 To oStartPoints.Count - 1

            ' Uses the first component recorded at this point, so where several components meet at
            ' one point the ADP is the owner of whichever component was intersected first.
            Dim curADP As AAdvacnedDrawingParametric = oComponentsToADPs(oComponentsToIntersectPoints(oStartPoints(i))(0))

            'create the crossSection adp and if appropriate the subADPs (from next point to point in startpoint collection
            If i > 0 Then

                ' Walks back from the previous start point to the first, pairing the current ADP
                ' with each ADP hit nearer the start.
                For j As Integer = i - 1 To 0 Step -1

                    Dim prevADP As AAdvacnedDrawingParametric = curADP
                    Dim subADP As AAdvacnedDrawingParametric = oComponentsToADPs(oComponentsToIntersectPoints(oStartPoints(j))(0))

                Next

            End If

        Next

    End Sub

    ''' <summary>
    ''' Wraps the source ADP and line in new event args and raises the event with this instance as
    ''' sender; with no handler attached, RaiseEvent does nothing.
    ''' </summary>
    Protected Sub OnRequiresADPCrossSection(ByVal SourceADP As AAdvacnedDrawingParametric, ByVal SelectionLine As LineComponent)

        RaiseEvent RequiresADPCrossSection(Me, New RequiresADPCrossSectionEventArgs(SourceADP, SelectionLine))

    End Sub

#End Region

End Class

''' <summary>
''' Concrete cross section that keeps the base Recalculate unchanged; its constructor only runs the
''' base constructor.
''' </summary>
Public Class GenericCrossSectionADP
    Inherits ACrossSectionADP

#Region " Constructors"

    Public Sub New()

        MyBase.New()

    End Sub

#End Region

End Class
