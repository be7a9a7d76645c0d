' Chains parametric elements end to end and treats them as one element: its components, length,
' connection points and drawing layers are built from the children in chain order. AddELMItem
' snaps each new item onto a reference item. It moves the item so that two unused connection
' points with the same key coincide, then turns it by RelativeRotationalAngle about that joint.
' Rotate, Translate and the flips apply to every child and to the three reference lines, and each
' ends by calling RecalcuatePropertiesFromComponents. CopyFromExisting rebuilds the children and
' the starting and ending items as new objects, choosing the copy constructor by ELMType.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports WeltaRia.PKLibrary.SharedLibrary

Public Class ELMChainParametric
    Inherits AELMParametric

#Region "Fields"
    ''' <summary>
    ''' Children in chain order; index 0 is the first item and Count - 1 the last. Dispose disposes
    ''' them, and CopyFromExisting fills the list with copies rather than shared references.
    ''' </summary>
    Private oELMItems As New List(Of AELMParametric)
    ''' <summary>
    ''' Passed as the rotation argument when an item is attached, so it applies only to items added
    ''' after it is set.
    ''' </summary>
    Private dRelativeRotationalAngle As Double
    Private dStartingItemBorderAngle As Double
    Private dEndingItemBorderAngle As Double
#End Region

#Region "Dispose"
    ''' <summary>
    ''' The base is disposed first, then every child, and the list is emptied so the chain keeps no
    ''' reference to disposed items.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        For Each oItem As AELMParametric In oELMItems
            oItem.Dispose()
        Next

        oELMItems.Clear()

    End Sub
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Runs the parameterless constructor first so the base is initialised before the deep copy
    ''' overwrites its state.
    ''' </summary>
    Public Sub New(ByVal SourceELMParametric As ELMChainParametric)
        MyClass.New()
        CopyFromExisting(SourceELMParametric)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' AsReadOnly wraps the live list, so callers see later additions but cannot add or remove
    ''' items themselves.
    ''' </summary>
    Public ReadOnly Property ELMItems As ReadOnlyCollection(Of AELMParametric)
        Get
            Return oELMItems.AsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing for an empty chain instead of throwing.
    ''' </summary>
    Public ReadOnly Property FirstELMItem As AELMParametric
        Get
            If ELMItems.Count > 0 Then
                Return ELMItems(0)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property LastELMItem As AELMParametric
        Get
            If ELMItems.Count > 0 Then
                Return ELMItems(ELMItems.Count - 1)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Changing this does not re-rotate items already in the chain; it only affects later
    ''' AddELMItem calls.
    ''' </summary>
    Public Property RelativeRotationalAngle As Double
        Get
            Return dRelativeRotationalAngle
        End Get
        Set(value As Double)
            dRelativeRotationalAngle = value
            OnPropertyChanged("RelativeRotationalAngle")
        End Set
    End Property

    Public Overrides ReadOnly Property ELMType As ELMParametricTypes
        Get
            Return ELMParametricTypes.ELMChain
        End Get
    End Property
    ''' <summary>
    ''' The getter builds a new list each call from the children's components in chain order. The
    ''' setter always throws, because a chain's components come only from its children.
    ''' </summary>
    Public Overrides Property Components As List(Of IComponent)
        Get
            Dim lstReturn As New List(Of IComponent)
            For Each oElm As AELMParametric In ELMItems
                lstReturn.AddRange(oElm.Components)
            Next
            Return lstReturn
        End Get
        Set(value As List(Of IComponent))
            Throw New Exception("Cannot Set Components Explicitly for ELM Chains")
        End Set
    End Property
    ''' <summary>
    ''' Sum of the child lengths, so items of 100 and 250 give 350, and an empty chain gives 0.
    ''' </summary>
    Public Overrides Property Length As Double
        Get
            Dim dReturn As Double = 0
            For Each oElm As AELMParametric In ELMItems
                dReturn = dReturn + oElm.Length
            Next
            Return dReturn
        End Get
        Set(value As Double)
            SetLength(value)
        End Set
    End Property

#End Region

#Region "Functions"
    ''' <summary>
    ''' An empty chain passes, because the loop never runs.
    ''' </summary>
    Public Overrides Function ValidForDrawing() As Boolean
        For Each oElm As AELMParametric In ELMItems
            If oElm.ValidForDrawing = False Then Return False
        Next

        Return True
    End Function
    ''' <summary>
    ''' Child layers come first, in chain order, followed by the chain's own dimension reports. An
    ''' invalid chain returns an empty list.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim oALReturnLayers As New ArrayList

        If ValidForDrawing() = True Then

            For Each oElm As AELMParametric In ELMItems
                For Each oObj As Object In oElm.DrawMeLayers(oALLayers)
                    oALReturnLayers.Add(oObj)
                Next
            Next

            oALReturnLayers.AddRange(DrawDimensionReports(DimensionReportingSettings))

        End If

        Return oALReturnLayers
    End Function

    ''' <summary>
    ''' Points where adjacent items meet are listed once per item, so the same location usually
    ''' appears twice.
    ''' </summary>
    Public Overrides Function GetAllConnectionPoints() As List(Of KeyValuePair(Of String, PointD))
        Dim lstReturn As New List(Of KeyValuePair(Of String, PointD))

        For Each oElm As AELMParametric In ELMItems
            lstReturn.AddRange(oElm.GetAllConnectionPoints)
        Next

        Return lstReturn
    End Function
    ''' <summary>
    ''' Example: item A has points a1 at (0,0) and a2 at (10,0), and item B has b1 at (10,0) and b2
    ''' at (20,0). a2 and b1 match within 0.001, so (10,0) is recorded and only a1 and b2 are
    ''' returned. With zero or one item, every point is returned.
    ''' </summary>
    Public Overrides Function GetAllUnusedConnectionPoints() As List(Of KeyValuePair(Of String, PointD))
        Dim lstReturn As New List(Of KeyValuePair(Of String, PointD))

        If ELMItems.Count > 1 Then
            Dim oDict As New Dictionary(Of PointD, String)

            Dim lstConnectionPoints As List(Of KeyValuePair(Of String, PointD)) = GetAllConnectionPoints()
            Dim lstComparisonConnectionPoints As List(Of KeyValuePair(Of String, PointD)) = GetAllConnectionPoints()

            ' Both lists come from separate calls over the same children, so equal indices mean
            ' the same point; i <> iOptions stops a point matching itself. Exit For stops scanning
            ' once a match has been recorded.
            For i As Integer = 0 To lstConnectionPoints.Count - 1 Step 1
                For iOptions As Integer = 0 To lstComparisonConnectionPoints.Count - 1 Step 1
                    Dim oCP As KeyValuePair(Of String, PointD) = lstConnectionPoints(i)
                    Dim oComparisonCP As KeyValuePair(Of String, PointD) = lstComparisonConnectionPoints(iOptions)

                    If (i <> iOptions) And Math.Abs(oCP.Value.X - oComparisonCP.Value.X) < 0.001 And Math.Abs(oCP.Value.Y - oComparisonCP.Value.Y) < 0.001 Then
                        If oDict.ContainsKey(oCP.Value) = False Then
                            oDict.Add(oCP.Value, oCP.Key)
                            Exit For
                        End If
                    End If
                Next
            Next

            ' The filter looks the point up in the dictionary, so every point at a recorded
            ' location is dropped, including the partner whose own entry was skipped as a
            ' duplicate.
            For Each oConnectionPoint As KeyValuePair(Of String, PointD) In GetAllConnectionPoints()
                If oDict.ContainsKey(oConnectionPoint.Value) = False Then
                    lstReturn.Add(oConnectionPoint)
                End If
            Next
        Else
            lstReturn.AddRange(GetAllConnectionPoints)
        End If


        Return lstReturn
    End Function

    ''' <summary>
    ''' Angles that AngleIsZero treats as zero do nothing. Turning each child about the same pivot
    ''' keeps the children's relative positions, and RotationAngle accumulates the total turn.
    ''' </summary>
    Public Overrides Sub Rotate(ByVal PivotPoint As PointD, ByVal Radians As Double)
        If MathHelpers.AngleIsZero(Radians, True) = False Then
            For Each oElm As AELMParametric In ELMItems
                oElm.Rotate(PivotPoint, Radians)
            Next

            RotationAngle = RotationAngle + Radians

            'rotate the length, thickness and virtual length reference lines
            LengthReferenceLine.Rotate(PivotPoint, Radians)
            ThicknessReferenceLine.Rotate(PivotPoint, Radians)
            VirtualLengthReferenceLine.Rotate(PivotPoint, Radians)


            'Call this to ensure that the starting and ending items get rotated to the correct connection points
            RecalcuatePropertiesFromComponents()
        End If

    End Sub
    ''' <summary>
    ''' Equal points skip the whole move, including the recalculation.
    ''' </summary>
    Public Overrides Sub Translate(ByVal ReferencePoint As PointD, ByVal DestinationPoint As PointD)
        If MathHelpers.PointsAreEqual(ReferencePoint, DestinationPoint) = False Then
            For Each oElm As AELMParametric In ELMItems
                oElm.Translate(ReferencePoint, DestinationPoint)
            Next

            'translate the length, thickness and virtual length reference lines
            LengthReferenceLine.Translate(ReferencePoint, DestinationPoint)
            ThicknessReferenceLine.Translate(ReferencePoint, DestinationPoint)
            VirtualLengthReferenceLine.Translate(ReferencePoint, DestinationPoint)

            RecalcuatePropertiesFromComponents()
        End If
    End Sub
    ''' <summary>
    ''' Unlike Rotate and Translate, the flips have no no-op check and always recalculate.
    ''' </summary>
    Public Overrides Sub FlipVertically(ByVal ReferencePoint As PointD)
        For Each oElm As AELMParametric In ELMItems
            oElm.FlipVertically(ReferencePoint)
        Next

        LengthReferenceLine.FlipVertically(ReferencePoint)
        ThicknessReferenceLine.FlipVertically(ReferencePoint)
        VirtualLengthReferenceLine.FlipVertically(ReferencePoint)

        RecalcuatePropertiesFromComponents()
    End Sub
    ''' <summary>
    ''' Same steps as FlipVertically, mirrored along the other axis.
    ''' </summary>
    Public Overrides Sub FlipHorizontally(ByVal ReferencePoint As PointD)
        For Each oELM As AELMParametric In ELMItems
            oELM.FlipHorizontally(ReferencePoint)
        Next

        LengthReferenceLine.FlipHorizontally(ReferencePoint)
        ThicknessReferenceLine.FlipHorizontally(ReferencePoint)
        VirtualLengthReferenceLine.FlipHorizontally(ReferencePoint)

        RecalcuatePropertiesFromComponents()
    End Sub

    ''' <summary>
    ''' Attaches after the current last item; on an empty chain the reference is Nothing, so the
    ''' item is only rotated and added, not snapped.
    ''' </summary>
    Public Function AddStandardELMItem(ByVal SourceELM As AELMParametric) As Boolean
        Dim oRefELMItem As AELMParametric = Nothing
        If ELMItems.Count > 0 Then oRefELMItem = ELMItems(ELMItems.Count - 1)

        Return AddStandardELMItem(SourceELM, oRefELMItem)
    End Function

    ''' <summary>
    ''' With a reference, the source may attach only at points of its base starting items and the
    ''' reference only at points of its base ending items. Without one, there is no snapping.
    ''' </summary>
    Public Function AddStandardELMItem(ByVal SourceELM As AELMParametric, ByVal ReferenceELM As AELMParametric) As Boolean

        If Not IsNothing(ReferenceELM) Then
            Return AddELMItem(SourceELM, SourceELM.GetBaseStartingItems, ReferenceELM, ReferenceELM.GetBaseEndingItems)
        Else
            Return AddELMItem(SourceELM, SourceELM.GetBaseStartingItems, Nothing, Nothing)
        End If

    End Function
#End Region

#Region "Helper Functions"
    ''' <summary>
    ''' Attaches to the current last item, with no filtering by sub-items.
    ''' </summary>
    Public Function AddELMItem(ByVal oELMItem As AELMParametric) As Boolean
        Dim oRefELMItem As AELMParametric = Nothing
        If ELMItems.Count > 0 Then oRefELMItem = ELMItems(ELMItems.Count - 1)

        Return AddELMItem(oELMItem, oRefELMItem)
    End Function

    ''' <summary>
    ''' Passes Nothing for both sub-item lists, so all unused points of both items are candidates.
    ''' </summary>
    Public Function AddELMItem(ByVal oELMItem As AELMParametric, ByVal oRefELM As AELMParametric) As Boolean
        Return AddELMItem(oELMItem, Nothing, oRefELM, Nothing)
    End Function

    ''' <summary>
    ''' Returns False when oELMItem is Nothing or no candidate keys match; the item is then neither
    ''' moved nor added. Example: source points "A"@(0,0) and "B"@(5,0), reference points
    ''' "A"@(30,10) and "B"@(40,10). Both loops scan from the end, so "B" pairs first: the source
    ''' moves so that (5,0) lands on (40,10), then turns about (40,10).
    ''' </summary>
    Public Function AddELMItem(ByVal oELMItem As AELMParametric, ByVal oSubELMItems As List(Of AELMParametric), ByVal oRefELM As AELMParametric, ByVal oSubRefELMs As List(Of AELMParametric)) As Boolean

        Dim oELM As AELMParametric = oELMItem
        Dim oRefELMItem As AELMParametric = oRefELM

        If IsNothing(oELM) = False Then
            If IsNothing(oRefELMItem) = False Then

                'make sure all the subElms match to parent
                Dim lstUpdatedUnusedConnectionPoints As New List(Of KeyValuePair(Of String, PointD))
                For Each oConnectionPoint As KeyValuePair(Of String, PointD) In oELM.GetAllUnusedConnectionPoints
                    lstUpdatedUnusedConnectionPoints.Add(oConnectionPoint)
                Next

                ' Keeps only the sub-items' unused points that lie within 0.001 of one of the
                ' item's own unused points, and uses the sub-item's key. If nothing is kept, no
                ' joint is possible and the function returns False.
                If IsNothing(oSubELMItems) = False AndAlso oSubELMItems.Count > 0 Then
                    Dim lstFinalUnusedConnectionPoints As New List(Of KeyValuePair(Of String, PointD))

                    Dim lstOptionalUnusedConnectionPoints As New List(Of KeyValuePair(Of String, PointD))
                    For Each oSubElm As AELMParametric In oSubELMItems
                        lstOptionalUnusedConnectionPoints.AddRange(oSubElm.GetAllUnusedConnectionPoints)
                    Next

                    For Each oSubConnectionPoint As KeyValuePair(Of String, PointD) In lstOptionalUnusedConnectionPoints
                        For Each oConnectionPoint As KeyValuePair(Of String, PointD) In lstUpdatedUnusedConnectionPoints
                            If Math.Abs(oSubConnectionPoint.Value.X - oConnectionPoint.Value.X) < 0.001 And Math.Abs(oSubConnectionPoint.Value.Y - oConnectionPoint.Value.Y) < 0.001 Then
                                lstFinalUnusedConnectionPoints.Add(oSubConnectionPoint)
                            End If
                        Next
                    Next

                    lstUpdatedUnusedConnectionPoints = lstFinalUnusedConnectionPoints
                End If


                ' Scans from the end, so points later in the list are paired first.
                For iConnection As Integer = lstUpdatedUnusedConnectionPoints.Count - 1 To 0 Step -1
                    Dim oConnectionPoint As KeyValuePair(Of String, PointD) = lstUpdatedUnusedConnectionPoints(iConnection)

                    ' Re-read on each pass; nothing changes before a match, so every pass sees the
                    ' same reference points.
                    Dim lstUpdatedUnusedRefConnectionPoints As List(Of KeyValuePair(Of String, PointD)) = oRefELMItem.GetAllUnusedConnectionPoints

                    'make sure all the subRefElms match to parent
                    If IsNothing(oSubRefELMs) = False AndAlso oSubRefELMs.Count > 0 Then
                        Dim lstFinalUnusedConnectionPoints As New List(Of KeyValuePair(Of String, PointD))

                        Dim lstOptionalUnusedConnectionPoints As New List(Of KeyValuePair(Of String, PointD))
                        For Each oSubElm As AELMParametric In oSubRefELMs
                            lstOptionalUnusedConnectionPoints.AddRange(oSubElm.GetAllUnusedConnectionPoints)
                        Next

                        For Each oSubConnectionPoint As KeyValuePair(Of String, PointD) In lstOptionalUnusedConnectionPoints
                            For Each oRefCandidatePoint As KeyValuePair(Of String, PointD) In lstUpdatedUnusedRefConnectionPoints
                                If Math.Abs(oSubConnectionPoint.Value.X - oRefCandidatePoint.Value.X) < 0.001 And Math.Abs(oSubConnectionPoint.Value.Y - oRefCandidatePoint.Value.Y) < 0.001 Then
                                    lstFinalUnusedConnectionPoints.Add(oSubConnectionPoint)
                                End If
                            Next
                        Next

                        lstUpdatedUnusedRefConnectionPoints = lstFinalUnusedConnectionPoints
                    End If


                    For iRefConnection As Integer = lstUpdatedUnusedRefConnectionPoints.Count - 1 To 0 Step -1
                        Dim oRefConnectionPoint As KeyValuePair(Of String, PointD) = lstUpdatedUnusedRefConnectionPoints(iRefConnection)

                        ' Pairing is by key only; positions do not need to be close. Translating
                        ' first makes the joint the pivot, so the rotation leaves the joint in
                        ' place. The item is added only after it is positioned, so the
                        ' recalculation sees its final placement.
                        If oConnectionPoint.Key = oRefConnectionPoint.Key Then
                            oELM.Translate(oConnectionPoint.Value, oRefConnectionPoint.Value)
                            oELM.Rotate(oRefConnectionPoint.Value, RelativeRotationalAngle)
                            oELM.ParentELMParametric = Me
                            oELMItems.Add(oELM)
                            RecalcuatePropertiesFromComponents()
                            Return True
                        End If
                    Next
                Next

            Else
                ' Uses the single-argument Rotate overload, so the pivot is chosen by the item
                ' itself. There is no translation.
                oELM.Rotate(RelativeRotationalAngle)
                oELM.ParentELMParametric = Me
                oELMItems.Add(oELM)
                RecalcuatePropertiesFromComponents()
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' The border is one line from the first item's start to the last item's end; middle items add
    ''' no points. Example: last item starts at (10,5) and its length reference line runs from (0,0)
    ''' to (30,0), giving an end point of (40,5). A single item has index 0, so it yields one point
    ''' and an empty layer.
    ''' </summary>
    Public Function DrawBorder() As ArrayList
        Dim oALResults As New ArrayList

        If ValidForDrawing() = True Then
            Dim oOutLineLayer As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("ELM Border")

            Dim lstPoint1 As New List(Of PointD)
            Dim lstPoint2 As New List(Of PointD)

            For Each oELMItem As AELMParametric In ELMItems

                ' The index comes from IndexOf rather than a counter.
                Dim ii As Integer = ELMItems.IndexOf(oELMItem)

                If ii = 0 Then
                    lstPoint1.Add(New PointD(oELMItem.StartX, oELMItem.StartY))

                ElseIf ii = ELMItems.Count - 1 Then
                    lstPoint1.Add(New PointD(oELMItem.StartX + (oELMItem.LengthReferenceLine.EndPoint.X - oELMItem.LengthReferenceLine.StartPoint.X), oELMItem.StartY + (oELMItem.LengthReferenceLine.EndPoint.Y - oELMItem.LengthReferenceLine.StartPoint.Y)))

                End If

            Next


            ' At least two points are needed to form a segment; the coordinates are narrowed to
            ' Single for the render primitives.
            If lstPoint1.Count > 1 Then
                For ipt As Integer = 1 To lstPoint1.Count - 1 Step 1
                    oOutLineLayer.AddPrime(New ZALDETIA.Controls.RenderControl.Primes.DrawLine(CSng(lstPoint1(ipt - 1).X), CSng(lstPoint1(ipt - 1).Y), CSng(lstPoint1(ipt).X), CSng(lstPoint1(ipt).Y), 0, Color.Black, 0))
                Next
            End If

            oALResults.Add(oOutLineLayer)

        End If

        Return oALResults
    End Function
    Public Overloads Sub SetLength(ByVal SourceLength As Double)

        ' The snapshot is needed because ELMItems wraps oELMItems, so clearing the field would
        ' also empty the loop source.
        Dim lstOriginalElements As New List(Of AELMParametric)(ELMItems)
        Dim dOriginalLength As Double = Length

        Dim dOldDynamicElasticityMin As Object = Single.MaxValue
        Dim dOldDynamicElasticityMax As Object = Single.MinValue


        For Each oElm As AELMParametric In lstOriginalElements
            If oElm.ElasticityMultiplyer < dOldDynamicElasticityMin Then
                dOldDynamicElasticityMin = oElm.ElasticityMultiplyer
            End If
            If oElm.ElasticityMultiplyer > dOldDynamicElasticityMax Then
                dOldDynamicElasticityMax = oElm.ElasticityMultiplyer
            End If
        Next

        oELMItems.Clear()


        For Each oELM As AELMParametric In lstOriginalElements

            Select Case oELM.ELMType

                Case ELMParametricTypes.Dynamic
                    Dim oDynamicELM = CType(oELM, DynamicELMParametric)

                Case ELMParametricTypes.ELMChain

            End Select

            oELMItems.Add(oELM)

        Next

        ' Runs after the list has been refilled, so the recalculation sees every child again.
        RecalcuatePropertiesFromComponents()
    End Sub

    ''' <summary>
    ''' Empties the chain without disposing the removed items and without calling
    ''' RecalcuatePropertiesFromComponents.
    ''' </summary>
    Public Sub Clear()
        oELMItems.Clear()

    End Sub
    ''' <summary>
    ''' Base state is copied first, then the children are rebuilt. Each child is copied by the copy
    ''' constructor for its ELMType; nested chains recurse through this method. Items of any other
    ''' type are not copied.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As ELMChainParametric)
        MyBase.CopyFromExisting(SourceObject)

        oELMItems.Clear()

        For Each oELM As AELMParametric In SourceObject.ELMItems

            Select Case oELM.ELMType
                Case ELMParametricTypes.Standard
                    oELMItems.Add(New ELMParametric(DirectCast(oELM, ELMParametric)))
                Case ELMParametricTypes.Dynamic
                    oELMItems.Add(New DynamicELMParametric(DirectCast(oELM, DynamicELMParametric)))
                Case ELMParametricTypes.ELMChain
                    oELMItems.Add(New ELMChainParametric(DirectCast(oELM, ELMChainParametric)))
            End Select

        Next

        ' Starting and ending items are rebuilt the same way, so the copy shares no item objects
        ' with the source.
        StartingItems.Clear()
        For Each oItem As AELMParametric In SourceObject.StartingItems
            Select Case oItem.ELMType
                Case ELMParametricTypes.Standard
                    StartingItems.Add(New ELMParametric(DirectCast(oItem, ELMParametric)))
                Case ELMParametricTypes.Dynamic
                    StartingItems.Add(New DynamicELMParametric(DirectCast(oItem, DynamicELMParametric)))
                Case ELMParametricTypes.ELMChain
                    StartingItems.Add(New ELMChainParametric(DirectCast(oItem, ELMChainParametric)))
            End Select
        Next

        EndingItems.Clear()
        For Each oItem As AELMParametric In SourceObject.EndingItems
            Select Case oItem.ELMType
                Case ELMParametricTypes.Standard
                    EndingItems.Add(New ELMParametric(DirectCast(oItem, ELMParametric)))
                Case ELMParametricTypes.Dynamic
                    EndingItems.Add(New DynamicELMParametric(DirectCast(oItem, DynamicELMParametric)))
                Case ELMParametricTypes.ELMChain
                    EndingItems.Add(New ELMChainParametric(DirectCast(oItem, ELMChainParametric)))
            End Select
        Next


        ' Set through the property, so a RelativeRotationalAngle change notification is raised.
        RelativeRotationalAngle = SourceObject.RelativeRotationalAngle

    End Sub
#End Region
End Class
