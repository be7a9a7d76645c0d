''' <summary>
''' Keeps a row of item parametrics with intermediate parametrics between them, and lays the
''' intermediates out along a guide line drawn across the container. SetParametricCount grows or
''' shrinks both lists together, adding each intermediate just before the item that follows it, so n
''' items carry n - 1 intermediates when the lists are changed only through it. Recalculate rebuilds
''' the container's own geometry, derives the guide line from ConfigurationOrientationType and the
''' container bounds, and then projects each intermediate's FaceLocationReferencePoint onto that
''' line. Each intermediate is then recalculated as a child. Those not holding their location are
''' slid along the line so they are evenly spaced between the nearest held intermediates or the
''' line's ends.
''' </summary>
Public Class IntermediateItemContainerParametric
    Inherits AAdvacnedDrawingParametric


#Region "Enumerations"
    ''' <summary>
    ''' Each of the first six values selects a guide line in Recalculate. Custom matches no case
    ''' there, so ConfigurationOrientationComponent keeps whatever line it already held.
    ''' </summary>
    Public Enum StandardConfigurationOrientationTypes
        Vertical
        Horizontal
        VerticalOnLeft
        VerticalOnRight
        HorizontalOnBottom
        HorizontalOnTop
        Custom
    End Enum
#End Region


#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Destructor"

    ''' <summary>
    ''' Both child lists are disposed after the base, then cleared, so they stay non-null but empty.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        If Not IsNothing(oIntermediateParametrics) Then
            For Each oIP As AAdvacnedDrawingParametric In oIntermediateParametrics
                oIP.Dispose()
            Next
            oIntermediateParametrics.Clear()
        End If
        If Not IsNothing(oParametrics) Then
            For Each oP As AAdvacnedDrawingParametric In oParametrics
                oP.Dispose()
            Next
            oParametrics.Clear()
        End If

    End Sub
#End Region
#Region "Properties"

    Private oConfigurationOrientationType As StandardConfigurationOrientationTypes = StandardConfigurationOrientationTypes.Horizontal
    ''' <summary>
    ''' Guide line along which intermediates are placed. Recalculate replaces it for each standard
    ''' orientation and casts it to LineComponent, so under Custom it must already hold a line.
    ''' </summary>
    Private oConfigurationOrientationComponent As IComponent = Nothing
    ''' <summary>
    ''' Intermediate i is added and removed together with item i + 1 of oParametrics, which keeps it
    ''' between items i and i + 1.
    ''' </summary>
    Private oIntermediateParametrics As New System.Collections.Generic.List(Of AAdvacnedDrawingParametric)
    Private oParametrics As New System.Collections.Generic.List(Of AAdvacnedDrawingParametric)

    Public ReadOnly Property IntermediateParametricCount() As Integer
        Get
            Return oIntermediateParametrics.Count
        End Get

    End Property


    Public ReadOnly Property ParametricCount() As Integer
        Get
            Return oParametrics.Count
        End Get

    End Property

    ''' <summary>
    ''' The getter hands out the live list. Items added to it directly skip OnSubParametricAdded,
    ''' and a list assigned here is the one Dispose and the count properties then act on.
    ''' </summary>
    Public Property IntermediateParametrics() As System.Collections.Generic.List(Of AAdvacnedDrawingParametric)
        Get
            Return (oIntermediateParametrics)
        End Get
        Set(ByVal Value As System.Collections.Generic.List(Of AAdvacnedDrawingParametric))
            oIntermediateParametrics = Value
            OnPropertyChanged("IntermediateParametrics")
        End Set
    End Property

    Public Property Parametrics() As System.Collections.Generic.List(Of AAdvacnedDrawingParametric)
        Get
            Return (oParametrics)
        End Get
        Set(ByVal Value As System.Collections.Generic.List(Of AAdvacnedDrawingParametric))
            oParametrics = Value
            OnPropertyChanged("Parametrics")
        End Set
    End Property

    Public Property ConfigurationOrientationType() As StandardConfigurationOrientationTypes
        Get
            Return oConfigurationOrientationType
        End Get
        Set(ByVal value As StandardConfigurationOrientationTypes)
            oConfigurationOrientationType = value
            Me.OnPropertyChanged("ConfigurationOrientationType")
        End Set
    End Property

    Public Property ConfigurationOrientationComponent() As IComponent
        Get
            Return oConfigurationOrientationComponent
        End Get
        Set(ByVal value As IComponent)
            oConfigurationOrientationComponent = value
            Me.OnPropertyChanged("ConfigurationOrientationComponent")
        End Set
    End Property
#End Region
#Region "Methods & Functions"

    ''' <summary>
    ''' A NewCount of zero or less, or one equal to the current count, changes nothing. Growing from
    ''' 0 to 3 adds one item and then two item/intermediate pairs, giving 3 items and 2
    ''' intermediates. Growing from 3 to 5 adds two pairs, giving 5 and 4. Shrinking from 5 to 3
    ''' removes item 4 with intermediate 3, then item 3 with intermediate 2.
    ''' </summary>
    Public Sub SetParametricCount(ByVal NewCount As Integer)
        If NewCount <= 0 OrElse Me.ParametricCount = NewCount Then Return
        ' Number of items to add or remove.
        Dim AdjustmentCount As Object = System.Math.Abs(Me.ParametricCount - NewCount)
        If Me.ParametricCount < NewCount Then

            ' The first item has no left neighbour, so it is added alone and only the remaining
            ' AdjustmentCount - 1 items come with an intermediate.
            If Me.ParametricCount <= 0 Then
                Dim newItemLeft As New GeneralShapeParametric
                newItemLeft.Shape = ExtendedShapes.Rectangle
                Me.AddParametric(newItemLeft)

                For n As Integer = 1 To (AdjustmentCount - 1)
                    Dim newIntermediateLeft As New GeneralShapeParametric
                    Dim newItemRight As New GeneralShapeParametric
                    newIntermediateLeft.Shape = ExtendedShapes.Rectangle
                    newItemRight.Shape = ExtendedShapes.Rectangle
                    Me.AddItermediateParametric(newIntermediateLeft)


                    Me.AddParametric(newItemRight)
                Next
            Else
                ' Every added item follows an existing one, so each gets an intermediate added
                ' just before it.
                For n As Integer = 1 To AdjustmentCount
                    Dim newIntermediateLeft As New GeneralShapeParametric
                    Dim newItemRight As New GeneralShapeParametric
                    newIntermediateLeft.Shape = ExtendedShapes.Rectangle
                    newItemRight.Shape = ExtendedShapes.Rectangle
                    Me.AddItermediateParametric(newIntermediateLeft)

                    Me.AddParametric(newItemRight)
                Next
            End If

        ElseIf Me.ParametricCount > NewCount Then
            ' The loop bounds are evaluated once, before any removal. Walking down from the last
            ' index removes from the end, so the lower indices still to be visited stay valid.
            For n As Integer = (Me.ParametricCount - 1) To ((Me.ParametricCount - 1) - AdjustmentCount + 1) Step -1

                Me.RemoveParametric(n)
                ' Intermediate n - 1 is the one paired with item n. Because NewCount is at least
                ' 1, n never falls below 1, so the index is never negative.
                Me.RemoveItermediateParametric(n - 1)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Adding an intermediate raises OnSubParametricAdded, as AddParametric does for items. The
    ''' removal helpers raise no event.
    ''' </summary>
    Private Sub AddItermediateParametric(ByVal SourceParametric As AAdvacnedDrawingParametric)
        oIntermediateParametrics.Add(SourceParametric)
        OnSubParametricAdded(Me, SourceParametric)
    End Sub
    Private Sub RemoveItermediateParametric(ByVal SourceParametric As AAdvacnedDrawingParametric)
        oIntermediateParametrics.Remove(SourceParametric)
    End Sub

    Private Sub RemoveItermediateParametric(ByVal SourceParametricIndex As Integer)

        oIntermediateParametrics.RemoveAt(SourceParametricIndex)
    End Sub

    Private Sub AddParametric(ByVal SourceParametric As AAdvacnedDrawingParametric)
        oParametrics.Add(SourceParametric)
        OnSubParametricAdded(Me, SourceParametric)
    End Sub
    Private Sub RemoveParametric(ByVal SourceParametric As AAdvacnedDrawingParametric)
        oParametrics.Remove(SourceParametric)
    End Sub

    Private Sub RemoveParametric(ByVal SourceParametricIndex As Integer)

        oParametrics.RemoveAt(SourceParametricIndex)
    End Sub

    ''' <summary>
    ''' Runs in two passes over the intermediates. The first pass finds a point on the guide line
    ''' for each one, and the second recalculates each one and moves those not holding their
    ''' location to evenly spaced positions.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        Dim oAPPoint As PointD


        ' For a standard shape, a temporary GeneralShapeParametric copy rebuilds the outline. Its
        ' components replace this container's only when generation succeeds. A custom shape keeps
        ' its own components and just refreshes its properties from them.
        If Me.Shape <> ExtendedShapes.Custom Then
            Dim oTempGSP As New GeneralShapeParametric
            oTempGSP.CopyFromExisting(Me)
            If oTempGSP.GenerateComponentsFromShape() Then
                Components.Clear()
                Components.AddRange(oTempGSP.Components)
                RecalcuatePropertiesFromComponents()
            End If
        Else
            RecalcuatePropertiesFromComponents()
        End If
        ' Each guide line runs across the container's bounds. For example, with StartX 0, StartY
        ' 0, Width 100 and Height 50, Vertical gives (50,0)–(50,50), Horizontal gives
        ' (0,25)–(100,25), and HorizontalOnTop gives (0,50)–(100,50).
        Select Case ConfigurationOrientationType
            Case StandardConfigurationOrientationTypes.Vertical
                ConfigurationOrientationComponent = New LineComponent(New PointD(StartX + Width / 2, StartY),
                New PointD(StartX + Width / 2, StartY + Height), False)
            Case StandardConfigurationOrientationTypes.Horizontal
                ConfigurationOrientationComponent = New LineComponent(New PointD(StartX, StartY + Height / 2),
                New PointD(StartX + Width, StartY + Height / 2), False)
            Case StandardConfigurationOrientationTypes.VerticalOnLeft
                ConfigurationOrientationComponent = New LineComponent(New PointD(StartX, StartY),
                New PointD(StartX, StartY + Height), False)
            Case StandardConfigurationOrientationTypes.VerticalOnRight
                ConfigurationOrientationComponent = New LineComponent(New PointD(StartX + Width, StartY),
                New PointD(StartX + Width, StartY + Height), False)
            Case StandardConfigurationOrientationTypes.HorizontalOnBottom
                ConfigurationOrientationComponent = New LineComponent(New PointD(StartX, StartY),
                New PointD(StartX + Width, StartY), False)
            Case StandardConfigurationOrientationTypes.HorizontalOnTop
                ConfigurationOrientationComponent = New LineComponent(New PointD(StartX, StartY + Height),
                New PointD(StartX + Width, StartY + Height), False)

        End Select
        ' The guide line's direction is used for every projection and spacing step below.
        Dim VectorConfigurationOrientationComponent As VectorComponent = DirectCast(ConfigurationOrientationComponent, LineComponent).GetVector
        ' Maps each intermediate to its point on the guide line or its extension. The second pass
        ' reads it both for held neighbours and for the intermediate being moved.
        Dim oHoldLocationIPs As New Dictionary(Of AAdvacnedDrawingParametric, PointD)
        For n As Integer = 0 To (Me.IntermediateParametrics.Count - 1)
            Dim oAdvP As AAdvacnedDrawingParametric = IntermediateParametrics(n)
            Dim blnIPSet As Boolean = False
            Dim bln As Boolean = False
            ' A held intermediate whose reference point already lies on the guide line keeps that
            ' point. Otherwise it is projected perpendicularly onto the line, and if that fails it
            ' falls through to the not-held handling below.
            If oAdvP.HoldLocation Then
                If ConfigurationOrientationComponent.IsPointOnLine(oAdvP.FaceLocationReferencePoint) Then
                    blnIPSet = True
                    oAPPoint = oAdvP.FaceLocationReferencePoint
                    bln = True
                Else

                    Select Case ConfigurationOrientationComponent.ComponentType
                        Case ComponentTypes.Circle
                        Case ComponentTypes.Radius
                        Case ComponentTypes.Spiral
                        Case ComponentTypes.Arc
                        Case ComponentTypes.Ellipse
                        Case ComponentTypes.Line


                            Dim oTempVector As New VectorComponent
                            Dim oTempVector2 As New VectorComponent
                            ' Two rays of length 99999 start from the reference point, one at +90°
                            ' and one at −90° to the line. The first one that crosses the line
                            ' gives the projected point.
                            oTempVector.GenerateFromMagnitudeAndDirection(99999, VectorConfigurationOrientationComponent.Direction + (Math.PI / 2))
                            oTempVector2.GenerateFromMagnitudeAndDirection(99999, VectorConfigurationOrientationComponent.Direction - (Math.PI / 2))

                            Dim oTempLine As New LineComponent(oAdvP.FaceLocationReferencePoint, oTempVector.GetDestinationPoint(oAdvP.FaceLocationReferencePoint), False)
                            Dim oIPs As List(Of PointD) = oTempLine.GetIntersectionPoints(ConfigurationOrientationComponent)
                            If oIPs.Count > 0 Then
                                blnIPSet = True
                                oAPPoint = oIPs(0)
                                bln = True

                            Else

                                Dim oTempLine2 As New LineComponent(oAdvP.FaceLocationReferencePoint, oTempVector2.GetDestinationPoint(oAdvP.FaceLocationReferencePoint), False)
                                oIPs = oTempLine2.GetIntersectionPoints(ConfigurationOrientationComponent)
                                If oIPs.Count > 0 Then
                                    blnIPSet = True
                                    oAPPoint = oIPs(0)
                                    bln = True
                                End If
                            End If
                        Case ComponentTypes.Solid
                        Case ComponentTypes.Text
                    End Select
                End If
            End If
            ' Reached for intermediates that are not held and for held ones that could not be
            ' projected. HoldLocation is cleared, so the second pass will reposition them. Only a
            ' Line guide is handled, so for any other guide type no point is recorded.
            If Not blnIPSet Then
                oAdvP.HoldLocation = False
                Select Case ConfigurationOrientationComponent.ComponentType
                    Case ComponentTypes.Line


                        Dim oTempVector As New VectorComponent
                        Dim oTempLine As New LineComponent
                        Dim oTempVector2 As New VectorComponent
                        Dim oTempVector3 As New VectorComponent
                        oTempVector.GenerateFromMagnitudeAndDirection(99999, VectorConfigurationOrientationComponent.Direction)

                        ' Extends the guide line by 99999 units past both ends, so a reference
                        ' point lying beyond the segment still projects onto the extension.
                        oTempLine.EndPoint = oTempVector.GetDestinationPoint(ConfigurationOrientationComponent.EndPoint)
                        oTempVector.GenerateFromMagnitudeAndDirection(99999, VectorConfigurationOrientationComponent.Direction - Math.PI)
                        oTempLine.StartPoint = oTempVector.GetDestinationPoint(ConfigurationOrientationComponent.StartPoint)
                        oTempVector2.GenerateFromMagnitudeAndDirection(99999, VectorConfigurationOrientationComponent.Direction + (Math.PI / 2))
                        oTempVector3.GenerateFromMagnitudeAndDirection(99999, VectorConfigurationOrientationComponent.Direction - (Math.PI / 2))

                        Dim oTempLine1 As New LineComponent(oAdvP.FaceLocationReferencePoint, oTempVector2.GetDestinationPoint(oAdvP.FaceLocationReferencePoint), False)
                        Dim oIPs As List(Of PointD) = oTempLine1.GetIntersectionPoints(oTempLine)
                        If oIPs.Count > 0 Then


                            oAPPoint = oIPs(0)
                            bln = True

                        Else

                            Dim oTempLine2 As New LineComponent(oAdvP.FaceLocationReferencePoint, oTempVector3.GetDestinationPoint(oAdvP.FaceLocationReferencePoint), False)
                            oIPs = oTempLine2.GetIntersectionPoints(oTempLine)
                            If oIPs.Count > 0 Then

                                oAPPoint = oIPs(0)
                                bln = True
                            End If
                        End If
                End Select
            End If

            ' Only intermediates with a found point get an entry. The lookups in the second pass
            ' need an entry both for the intermediate being moved and for each held neighbour.
            If bln Then
                oHoldLocationIPs.Add(oAdvP, oAPPoint)
            End If
        Next

        For n As Integer = 0 To (Me.IntermediateParametrics.Count - 1)
            Dim oAdvP As AAdvacnedDrawingParametric = IntermediateParametrics(n)

            ' For Vertical, intermediates take the container's full X span. For Horizontal, they
            ' take its full Y span. In every case they are recalculated as children with this
            ' container as the last source.
            Select Case ConfigurationOrientationType
                Case StandardConfigurationOrientationTypes.Vertical
                    oAdvP.StartX = Me.StartX
                    oAdvP.Width = Me.Width
                    oAdvP.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                Case StandardConfigurationOrientationTypes.Horizontal
                    oAdvP.StartY = Me.StartY
                    oAdvP.Height = Me.Height
                    oAdvP.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
                Case Else
                    oAdvP.Recalculate(RecalculationSource, Me, RecalculationDirections.FromParent)
            End Select

            If Not oAdvP.HoldLocation Then
                Dim dblLen1 As Double = 0
                Dim dblLen2 As Double = Me.ConfigurationOrientationComponent.Length
                Dim iHLInd1 As Integer = -1
                Dim iHLInd2 As Integer = Me.IntermediateParametrics.Count
                Dim iHLCount As Integer = 0
                Dim dblAddLength As Double = 0
                Dim Vect As New VectorComponent
                ' Index n itself is skipped here because it is not held. The search stops at the
                ' first held index it finds.
                For m As Integer = n To 0 Step -1
                    If Me.IntermediateParametrics(m).HoldLocation Then
                        iHLInd1 = m
                        Select Case ConfigurationOrientationComponent.ComponentType
                            Case ComponentTypes.Radius
                            Case ComponentTypes.Line
                                Dim RadVect As New VectorComponent
                                ' The distance of a held neighbour is measured from the guide
                                ' line's start to its recorded point.
                                RadVect.GenerateFromStartPointEndPoint(ConfigurationOrientationComponent.StartPoint, oHoldLocationIPs(IntermediateParametrics(m)))
                                dblLen1 = RadVect.Magnitude
                            Case Else
                        End Select
                        Exit For

                    End If
                Next
                For m As Integer = n To (Me.IntermediateParametrics.Count - 1)
                    If Me.IntermediateParametrics(m).HoldLocation Then
                        iHLInd2 = m
                        Select Case ConfigurationOrientationComponent.ComponentType
                            Case ComponentTypes.Radius
                            Case ComponentTypes.Line
                                Dim RadVect As New VectorComponent
                                RadVect.GenerateFromStartPointEndPoint(ConfigurationOrientationComponent.StartPoint, oHoldLocationIPs(IntermediateParametrics(m)))
                                dblLen2 = RadVect.Magnitude
                            Case Else
                        End Select
                        Exit For

                    End If
                Next
                ' Number of unheld intermediates between the two bounds. The gap between the two
                ' bounding distances is split into iHLCount + 1 equal steps.
                iHLCount = iHLInd2 - (iHLInd1 + 1)
                dblAddLength = (dblLen2 - dblLen1) / (iHLCount + 1)
                ' Target distance along the guide line. With index 1 held at 150 on a 300 line, n
                ' = 2 gets iHLInd1 = 1, iHLInd2 = 3 and a step of 75, so 150 + 75 × 1 = 225.
                Vect.GenerateFromMagnitudeAndDirection(dblLen1 + (dblAddLength * (n - iHLInd1)), VectorConfigurationOrientationComponent.Direction)
                Dim AdjustPoint As PointD = Vect.GetDestinationPoint(ConfigurationOrientationComponent.StartPoint)

                For Each oComp As IComponent In oAdvP.Components
                    ' Each component is moved by the offset from the intermediate's recorded point
                    ' to the target point, so that the recorded point lands on the target.
                    oComp.Translate(oHoldLocationIPs(oAdvP), AdjustPoint)
                Next

                ' After the move, the intermediate's bounds are refreshed from its translated
                ' components.
                oAdvP.RecalcuatePropertiesFromComponents()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Layers are gathered in order: the container's own layers, then the items, then the
    ''' intermediates. Children failing ValidForDrawing are skipped, and each call receives the same
    ''' oALLayers.
    ''' </summary>
    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        Dim oArrayList As ArrayList
        oArrayList = New ArrayList()
        oArrayList.AddRange(MyBase.DrawMeLayers(oALLayers))
        For Each oParam As AAdvacnedDrawingParametric In Me.Parametrics
            If oParam.ValidForDrawing Then
                oArrayList.AddRange(oParam.DrawMeLayers(oALLayers))
            End If
        Next
        For Each oParam As AAdvacnedDrawingParametric In Me.IntermediateParametrics
            If oParam.ValidForDrawing Then
                oArrayList.AddRange(oParam.DrawMeLayers(oALLayers))
            End If
        Next

        Return (oArrayList)


    End Function

    ''' <summary>
    ''' Children are cloned one by one into the existing lists, which are cleared first; no
    ''' OnSubParametricAdded is raised. The guide line is assigned, not cloned, and is rebuilt on
    ''' the next Recalculate unless the orientation is Custom.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As IntermediateItemContainerParametric)
        MyBase.CopyFromExisting(SourceObject)
        Me.ConfigurationOrientationType = SourceObject.ConfigurationOrientationType
        Me.ConfigurationOrientationComponent = SourceObject.ConfigurationOrientationComponent
        Me.IntermediateParametrics.Clear()
        For Each iParam As AAdvacnedDrawingParametric In SourceObject.IntermediateParametrics
            Me.IntermediateParametrics.Add(iParam.Clone)
        Next
        Me.Parametrics.Clear()
        For Each oParam As AAdvacnedDrawingParametric In SourceObject.Parametrics
            Me.Parametrics.Add(oParam.Clone)
        Next
    End Sub
    ''' <summary>
    ''' Builds the copy through CopyFromExisting, so the copy gets its own child clones.
    ''' </summary>
    Public Function Clone() As IntermediateItemContainerParametric
        Dim oNewIICP As New IntermediateItemContainerParametric
        oNewIICP.CopyFromExisting(Me)
        Return (oNewIICP)

    End Function


#End Region

End Class
