' Defines the event argument types this drawing parametric raises, the protected hooks that raise
' its sync events, and geometry helpers that read or rewrite the shared Components list. Each sync
' hook wraps its inputs in an argument object, raises the event, then copies the handler's Handled
' and SyncRequired answers back through ByRef parameters. The geometry helpers extract vertices,
' group components by shared endpoints, find intersections, test containment, translate, scale and
' reverse. SortComponentsClockwise, GetPairedComponent and SimplifyComponents replace or reorder
' entries of Components in place. SortComponentsClockwise relies on GetPairedComponent, which can
' swap a component for its reversed copy while chaining.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports WeltaRia.PKDataAccessLibrary
Imports TormeVex.ExtensionMethods
Imports ZALDETIA.SharedLibrary

Partial Public MustInherit Class AAdvacnedDrawingParametric
   Inherits ASerializableADP
   Implements IAdvancedDrawingParametric
   Implements INotifyPropertyChanged

#Region " Events "

   ''' <summary>
   ''' Carries the name of the dimension that changed; the name defaults to an empty string rather
   ''' than Nothing.
   ''' </summary>
   Public Class DimensionChangedEventArgs
      Inherits EventArgs

      Private sDimensionName As String

      Public Sub New()
         Me.sDimensionName = ""
      End Sub

      ''' <summary>
      ''' Chains to the parameterless constructor first, so the field is initialised before the
      ''' supplied name is assigned through the property.
      ''' </summary>
      Public Sub New(ByVal NewDimensionName As String)
         Me.New()
         Me.DimensionName = NewDimensionName
      End Sub

      Public Property DimensionName() As String
         Get
            Return Me.sDimensionName
         End Get
         Set(ByVal Value As String)
            Me.sDimensionName = Value
         End Set
      End Property
   End Class

   ''' <summary>
   ''' Pairs a newly added parametric with the parametric it was added to; either reference may be
   ''' left as Nothing.
   ''' </summary>
   Public Class SubParametricAddedEventArgs
      Inherits EventArgs

      Private oParentParametric As AAdvacnedDrawingParametric
      Private oNewParametric As AAdvacnedDrawingParametric

      Public Sub New()
         Me.oParentParametric = Nothing
         Me.oNewParametric = Nothing
      End Sub
      ''' <summary>
      ''' Only the new parametric is known here, so ParentParametric keeps the Nothing set by the
      ''' chained constructor.
      ''' </summary>
      Public Sub New(ByVal NewNewParametric As AAdvacnedDrawingParametric)
         Me.New()

         Me.NewParametric = NewNewParametric
      End Sub
      Public Sub New(ByVal NewParentParametric As AAdvacnedDrawingParametric, ByVal NewNewParametric As AAdvacnedDrawingParametric)
         Me.New()

         Me.NewParametric = NewNewParametric
         Me.ParentParametric = NewParentParametric
      End Sub

      Public Property ParentParametric() As AAdvacnedDrawingParametric
         Get
            Return Me.oParentParametric
         End Get
         Set(ByVal Value As AAdvacnedDrawingParametric)
            Me.oParentParametric = Value
         End Set
      End Property

      Public Property NewParametric() As AAdvacnedDrawingParametric
         Get
            Return Me.oNewParametric
         End Get
         Set(ByVal Value As AAdvacnedDrawingParametric)
            Me.oNewParametric = Value
         End Set
      End Property

   End Class

   ''' <summary>
   ''' Tells handlers which parametric wants defaults and which measurement types and named
   ''' properties it is asking for.
   ''' </summary>
   Public Class DefaultPropertyRequestedEventArgs
      Inherits EventArgs

      Private m_Requestor As AAdvacnedDrawingParametric
      Private m_lRequestedDimensions() As ExtendedMeasurementTypes
      Private m_lRequestedProperties() As String

      ''' <summary>
      ''' ReDim with an upper bound of -1 gives a zero-length array, so handlers can loop over
      ''' RequestedProperties without a Nothing check when no properties were asked for.
      ''' </summary>
      Public Sub New(ByVal Requestor As AAdvacnedDrawingParametric, ByVal RequestedDimensions() As ExtendedMeasurementTypes)
         Me.m_Requestor = Requestor
         Me.m_lRequestedDimensions = RequestedDimensions
         ReDim Me.m_lRequestedProperties(-1)
      End Sub

      ''' <summary>
      ''' The caller's arrays are stored as they are, not copied, so later changes the caller makes
      ''' to them are visible to handlers.
      ''' </summary>
      Public Sub New(ByVal Requestor As AAdvacnedDrawingParametric, ByVal RequestedDimensions() As ExtendedMeasurementTypes, ByVal RequestedProperties() As String)
         Me.m_Requestor = Requestor
         Me.m_lRequestedDimensions = RequestedDimensions
         Me.m_lRequestedProperties = RequestedProperties
      End Sub

#Region " Properties "
      Public ReadOnly Property RequestingParametric() As AAdvacnedDrawingParametric
         Get
            Return Me.m_Requestor
         End Get
      End Property

      Public ReadOnly Property RequestedDimensions() As ExtendedMeasurementTypes()
         Get
            Return Me.m_lRequestedDimensions
         End Get
      End Property

      Public ReadOnly Property RequestedProperties() As String()
         Get
            Return Me.m_lRequestedProperties
         End Get
      End Property
#End Region

   End Class

   ''' <summary>
   ''' Describes why a sync to the window was requested, plus extra detail for recalculation-driven
   ''' requests.
   ''' </summary>
   Public Class SyncToWindowRequestedEventArgs
      Inherits EventArgs

      Private oRequestReason As SyncToWindowRequestReasons = SyncToWindowRequestReasons.NotSpecified
      Private oRecalculatedReasonDetails As New RecalculatedRequestReasonDetails

      ''' <summary>
      ''' Both field initialisers are overwritten here; passing Nothing for the details replaces the
      ''' default instance with Nothing.
      ''' </summary>
      Public Sub New(ByVal NewRequestReason As SyncToWindowRequestReasons, ByVal NewRecalculatedReasonDetails As RecalculatedRequestReasonDetails)
         Me.RequestReason = NewRequestReason
         Me.RecalculatedReasonDetails = NewRecalculatedReasonDetails
      End Sub

      Public Property RequestReason() As SyncToWindowRequestReasons
         Get
            Return Me.oRequestReason
         End Get
         Protected Set(ByVal value As SyncToWindowRequestReasons)
            ' The value is written only when it differs, which has the same end result as an
            ' unconditional write.
            If Me.oRequestReason <> value Then
               Me.oRequestReason = value
            End If
         End Set
      End Property

      Public Property RecalculatedReasonDetails() As RecalculatedRequestReasonDetails
         Get
            Return Me.oRecalculatedReasonDetails
         End Get
         Protected Set(ByVal value As RecalculatedRequestReasonDetails)
            Me.oRecalculatedReasonDetails = value
         End Set
      End Property
   End Class

   Partial Public Class RecalculatedEventArgs
      Inherits EventArgs

      ''' <summary>
      ''' Both sources start as Nothing and the direction as Unknown until the constructor assigns
      ''' them.
      ''' </summary>
      Private oRecalculationSource As AAdvacnedDrawingParametric = Nothing
      Private oLastRecalculationSource As AAdvacnedDrawingParametric = Nothing
      Private oRecalculationDirection As RecalculationDirections = RecalculationDirections.Unknown

      ''' <summary>
      ''' Sets the source, the last source and the direction through their properties rather than
      ''' the fields.
      ''' </summary>
      Public Sub New(ByVal NewRecalculationSource As AAdvacnedDrawingParametric, ByVal NewLastRecalculationSource As AAdvacnedDrawingParametric, ByVal NewRecalculationDirection As RecalculationDirections)
         Me.RecalculationSource = NewRecalculationSource
         Me.LastRecalculationSource = NewLastRecalculationSource
         Me.RecalculationDirection = NewRecalculationDirection
      End Sub
   End Class
#End Region

#Region " Variables "
#End Region

#Region " Public Methods "

   ''' <summary>
   ''' After the event is raised, the caller's Handled is overwritten with the value in the argument
   ''' object, so whatever the caller passed in is discarded. Subclasses can override this hook to
   ''' intercept the request before any handler sees it.
   ''' </summary>
   Protected Overridable Sub OnSyncingToAssignedOther(ByVal PropertyName As String, ByVal TargetObject As Object, ByRef Handled As Boolean)
      Dim EventReporter As New OtherSyncEventArgs(PropertyName, TargetObject)

      RaiseEvent SyncingToAssignedOther(Me, EventReporter)

      Handled = EventReporter.Handled
   End Sub
   ''' <summary>
   ''' Lets handlers decide whether a named property must be synced to the given Dimension; both
   ''' answers are copied back to the caller after the event returns.
   ''' </summary>
   Protected Overridable Sub OnDeterminingSyncingRequiredForDimension(ByVal PropertyName As String, ByVal TargetDimension As Dimension, _
                                                                      ByRef Handled As Boolean, ByRef SyncRequired As Boolean)
      Dim EventReporter As New DeterminingDimensionSyncRequiredEventArgs(PropertyName, TargetDimension)

      RaiseEvent DeterminingSyncingRequiredForDimension(Me, EventReporter)

      Handled = EventReporter.Handled
      SyncRequired = EventReporter.SyncRequired
   End Sub
   ''' <summary>
   ''' Same pattern as the dimension check, but the target is a Question and a
   ''' DeterminingQuestionSyncRequiredEventArgs carries the answers.
   ''' </summary>
   Protected Overridable Sub OnDeterminingSyncingRequiredForQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question, _
                                                                     ByRef Handled As Boolean, ByRef SyncRequired As Boolean)
      Dim EventReporter As New DeterminingQuestionSyncRequiredEventArgs(PropertyName, TargetQuestion)

      RaiseEvent DeterminingSyncingRequiredForQuestion(Me, EventReporter)

      Handled = EventReporter.Handled
      SyncRequired = EventReporter.SyncRequired
   End Sub
   ''' <summary>
   ''' Catch-all variant for targets that are neither a Dimension nor a Question; Handled and
   ''' SyncRequired are returned in the same way.
   ''' </summary>
   Protected Overridable Sub OnDeterminingSyncingRequiredForOther(ByVal PropertyName As String, ByVal TargetObject As Object, _
                                                                  ByRef Handled As Boolean, ByRef SyncRequired As Boolean)
      Dim EventReporter As New DeterminingOtherSyncRequiredEventArgs(PropertyName, TargetObject)

      RaiseEvent DeterminingSyncingRequiredForOther(Me, EventReporter)

      Handled = EventReporter.Handled
      SyncRequired = EventReporter.SyncRequired
   End Sub

   ''' <summary>
   ''' Builds a separate rectangle from this parametric's StartX, StartY, Width and Height and
   ''' recalculates it. For example, StartX 10, StartY 5, Width 40 and Height 20 give a 40 by 20
   ''' rectangle based at (10, 5). The component geometry of this object is not consulted.
   ''' </summary>
   Public Function GetBoundingShape() As GeneralShapeParametric
      Dim oNewParametric As New GeneralShapeParametric
      oNewParametric.Shape = ExtendedShapes.Rectangle
      oNewParametric.StartX = Me.StartX
      oNewParametric.StartY = Me.StartY
      oNewParametric.Width = Me.Width
      oNewParametric.Height = Me.Height
      oNewParametric.Recalculate()
      Return oNewParametric
   End Function

   ''' <summary>
   ''' Unlike GetBoundingShape, this copies all state CopyFromExisting takes from this object before
   ''' regenerating the components as a rectangle.
   ''' </summary>
   Public Function GenerateBoundsParametric() As AAdvacnedDrawingParametric
      Dim oNewParametric As AAdvacnedDrawingParametric = New GeneralShapeParametric
      oNewParametric.CopyFromExisting(Me)
      oNewParametric.GenerateComponentsFromShape(ExtendedShapes.Rectangle)
      Return oNewParametric
   End Function

   ''' <summary>
   ''' Convenience overload: no special handling of a single closed component, and a segment count
   ''' of 0 is passed to arc conversion.
   ''' </summary>
   Public Function GetAllVerticies() As PointD()
      Return Me.GetAllVerticies(False, 0)
   End Function
   ''' <summary>
   ''' Walks the components in list order. It adds the first component's start point, then every
   ''' component's end point except the last one's, so a closed outline does not repeat its start.
   ''' For a square A-B, B-C, C-D, D-A the result is A, B, C, D. Each radius component also
   ''' contributes the end points of all but the last segment of its polyline, placed before its own
   ''' end point. The flag only gates the single-closed-component check below; arcs are segmented
   ''' with SegmentizeCount either way. An empty list gives an empty array.
   ''' </summary>
   Public Function GetAllVerticies(ByVal SegmentizeRadiusComponents As Boolean, ByVal SegmentizeCount As Integer) As PointD()
      Dim oNewVertexList As New List(Of PointD)
      Dim lcrComponents As List(Of IComponent) = Me.Components
      Dim bAddPointsIfRectangle As Boolean = True

      ' A lone component whose start and end coincide within 0.001, such as a full circle, yields
      ' no vertices at all when segmentation is off.
      If SegmentizeRadiusComponents = False Then
         If lcrComponents.Count = 1 Then
            If Math.Abs(lcrComponents(0).StartPoint.X - lcrComponents(0).EndPoint.X) < 0.001 And Math.Abs(lcrComponents(0).StartPoint.Y - lcrComponents(0).EndPoint.Y) < 0.001 Then
               bAddPointsIfRectangle = False
            End If
         End If
      End If

      If bAddPointsIfRectangle = True Then
         For i As Integer = 0 To lcrComponents.Count - 1
            If i = 0 Then
               oNewVertexList.Add(lcrComponents(i).StartPoint)
            End If

            If lcrComponents(i).ComponentType = ComponentTypes.Radius Then
               Dim crPoints() As LineComponent = DirectCast(lcrComponents(i), RadiusComponent).ConvertToPolyLine(SegmentizeCount)

               For j As Integer = 0 To crPoints.Length - 1
                  If j < crPoints.Length - 1 Then
                     oNewVertexList.Add(crPoints(j).EndPoint)
                  End If
               Next
            End If

            If i = 0 Then
               oNewVertexList.Add(lcrComponents(i).EndPoint)
            ElseIf i < lcrComponents.Count - 1 Then
               oNewVertexList.Add(lcrComponents(i).EndPoint)
            End If

         Next
      End If

      Return oNewVertexList.ToArray
   End Function

   ''' <summary>
   ''' Groups components by endpoint with a 0.001 tolerance. Each key is the first point seen near
   ''' that location, and each component is listed under every key its start or end matches. For a
   ''' closed square this gives four keys with two components each. A component whose start and end
   ''' coincide is listed twice under the same key.
   ''' </summary>
   Public Function GetAllVertexComponentParings() As Dictionary(Of PointD, List(Of IComponent))
      Dim oReturnVertexPairs As New Dictionary(Of PointD, List(Of IComponent))
      Dim oComponent As IComponent
      Dim bPointFound As Boolean
      For Each oComponent In Me.Components
         bPointFound = False
         For Each oPair As KeyValuePair(Of PointD, List(Of IComponent)) In oReturnVertexPairs
            If Math.Abs(oComponent.StartPoint.X - oPair.Key.X) < 0.001 And Math.Abs(oComponent.StartPoint.Y - oPair.Key.Y) < 0.001 Then
               bPointFound = True
               oPair.Value.Add(oComponent)
            End If
         Next

         ' An exactly equal point would already have matched within tolerance, so Add never sees a
         ' duplicate key here.
         If bPointFound = False Then
            oReturnVertexPairs.Add(oComponent.StartPoint, New List(Of IComponent)(New IComponent() {oComponent}))
         End If

         bPointFound = False
         For Each oPair As KeyValuePair(Of PointD, List(Of IComponent)) In oReturnVertexPairs
            If Math.Abs(oComponent.EndPoint.X - oPair.Key.X) < 0.001 And Math.Abs(oComponent.EndPoint.Y - oPair.Key.Y) < 0.001 Then
               bPointFound = True
               oPair.Value.Add(oComponent)
            End If
         Next

         If bPointFound = False Then
            oReturnVertexPairs.Add(oComponent.EndPoint, New List(Of IComponent)(New IComponent() {oComponent}))
         End If
      Next

      Return oReturnVertexPairs
   End Function

   ''' <summary>
   ''' Concatenates each component's own point list in component order; points shared by
   ''' neighbouring components are not merged.
   ''' </summary>
   Public Function GetAllPoints() As System.Collections.Generic.List(Of PointD)
      Dim oReturnPoints As New System.Collections.Generic.List(Of PointD)
      For Each oComponent As IComponent In Me.Components
         oReturnPoints.AddRange(oComponent.GetAllPoints)
      Next
      Return oReturnPoints
   End Function

   ''' <summary>
   ''' Tests every component of this parametric against every component of the other. Points within
   ''' 0.001 of one already collected are dropped, so the first occurrence is kept. Gives an empty
   ''' list when nothing crosses.
   ''' </summary>
   Public Function GetIntersectionPoints(ByVal CompareParametric As AAdvacnedDrawingParametric) As System.Collections.Generic.List(Of PointD)
      Dim oIntersectionPoints As List(Of PointD)
      Dim oOrginalIntersectionPoints As New List(Of PointD)

      For Each oComponent As IComponent In Me.Components
         For Each oCompareComponent As IComponent In CompareParametric.Components
            oIntersectionPoints = oComponent.GetIntersectionPoints(oCompareComponent)
            For Each oPoint As PointD In oIntersectionPoints
               Dim bPointIsDuplicate As Boolean = False
               For Each oOrgPoint As PointD In oOrginalIntersectionPoints
                  If Math.Abs(oPoint.X - oOrgPoint.X) < 0.001 And Math.Abs(oPoint.Y - oOrgPoint.Y) < 0.001 Then
                     bPointIsDuplicate = True
                     Exit For
                  End If
               Next

               If bPointIsDuplicate = False Then
                  oOrginalIntersectionPoints.Add(oPoint)
               End If
            Next
         Next
      Next

      Return oOrginalIntersectionPoints
   End Function

   ''' <summary>
   ''' Picks the corner with the smallest X, with ties within 0.001 broken by the smallest Y. It
   ''' orients one of the two components meeting there so that it leaves that corner. Then it chains
   ''' the rest end to start through GetPairedComponent and replaces Components with the chain.
   ''' </summary>
   Public Sub SortComponentsClockwise()
      If Me.Components.Count > 0 Then
         Dim lReturnComponents As New List(Of IComponent)


         ' Starting at Single.MaxValue makes the first endpoint examined replace the sentinel.
         Dim oTopLeftCorner As New PointD(Single.MaxValue, Single.MaxValue)
         Dim lCorners As New System.Collections.Generic.List(Of IComponent)
         Dim oStartingComponent As IComponent = Nothing

         ' Checks both endpoints of every component. lCorners is reset whenever a new minimum is
         ' found, and it collects each component touching the current corner. A component with
         ' both ends on the corner is added twice.
         For Each oComponent As IComponent In Me.Components
            If Math.Abs(oComponent.StartPoint.X - oTopLeftCorner.X) < 0.001 Then
               If Math.Abs(oComponent.StartPoint.Y - oTopLeftCorner.Y) < 0.001 Then
                  lCorners.Add(oComponent)
               ElseIf oComponent.StartPoint.Y < oTopLeftCorner.Y Then
                  oTopLeftCorner = oComponent.StartPoint
                  lCorners.Clear()
                  lCorners.Add(oComponent)
               End If
            ElseIf oComponent.StartPoint.X < oTopLeftCorner.X Then
               oTopLeftCorner = oComponent.StartPoint
               lCorners.Clear()
               lCorners.Add(oComponent)
            End If

            If Math.Abs(oComponent.EndPoint.X - oTopLeftCorner.X) < 0.001 Then
               If Math.Abs(oComponent.EndPoint.Y - oTopLeftCorner.Y) < 0.001 Then
                  lCorners.Add(oComponent)
               ElseIf oComponent.EndPoint.Y < oTopLeftCorner.Y Then
                  oTopLeftCorner = oComponent.EndPoint
                  lCorners.Clear()
                  lCorners.Add(oComponent)
               End If
            ElseIf oComponent.EndPoint.X < oTopLeftCorner.X Then
               oTopLeftCorner = oComponent.EndPoint
               lCorners.Clear()
               lCorners.Add(oComponent)
            End If
         Next

         ' A start is chosen only when exactly two entries meet at the corner. With one, or three
         ' or more, oStartingComponent stays Nothing and the list is left as it is.
         If lCorners.Count = 2 Then
            Dim oPrimaryCornerVectorComponent As New VectorComponent
            Dim oSecondaryCornerVectorComponent As New VectorComponent

            Dim lPrimaryCornerVector As Double = 0.0
            Dim lSecondaryCornerVector As Double = 0.0

            ' Builds a vector pointing away from the corner along each component. Lines use the
            ' corner-to-far-end direction. Arcs use the tangent: the endpoint's angle rotated by
            ' +π/2 when travelling from the corner increases the angle, and by -π/2 otherwise.
            ' Only the direction is used later, so the Radius magnitude has no effect.
            Select Case lCorners(0).ComponentType
               Case ComponentTypes.Line
                  If Math.Abs(lCorners(0).StartPoint.X - oTopLeftCorner.X) < 0.001 And Math.Abs(lCorners(0).StartPoint.Y - oTopLeftCorner.Y) < 0.001 Then
                     oPrimaryCornerVectorComponent.GenerateFromStartPointEndPoint(lCorners(0).StartPoint, lCorners(0).EndPoint)
                  Else
                     oPrimaryCornerVectorComponent.GenerateFromStartPointEndPoint(lCorners(0).EndPoint, lCorners(0).StartPoint)
                  End If
               Case ComponentTypes.Radius
                  If Math.Abs(lCorners(0).StartPoint.X - oTopLeftCorner.X) < 0.001 And Math.Abs(lCorners(0).StartPoint.Y - oTopLeftCorner.Y) < 0.001 Then
                     Dim lRotationAmount As Double
                     If DirectCast(lCorners(0), RadiusComponent).StartAngle - DirectCast(lCorners(0), RadiusComponent).EndAngle < 0.0 Then
                        lRotationAmount = Math.PI / 2
                     Else
                        lRotationAmount = -Math.PI / 2
                     End If
                     oPrimaryCornerVectorComponent.GenerateFromMagnitudeAndDirection(DirectCast(lCorners(0), RadiusComponent).Radius, DirectCast(lCorners(0), RadiusComponent).StartAngle + lRotationAmount)
                  Else
                     Dim lRotationAmount As Double
                     If DirectCast(lCorners(0), RadiusComponent).EndAngle - DirectCast(lCorners(0), RadiusComponent).StartAngle < 0.0 Then
                        lRotationAmount = Math.PI / 2
                     Else
                        lRotationAmount = -Math.PI / 2
                     End If
                     oPrimaryCornerVectorComponent.GenerateFromMagnitudeAndDirection(DirectCast(lCorners(0), RadiusComponent).Radius, DirectCast(lCorners(0), RadiusComponent).EndAngle + lRotationAmount)
                  End If
            End Select

            Select Case lCorners(1).ComponentType
               Case ComponentTypes.Line
                  If Math.Abs(lCorners(1).StartPoint.X - oTopLeftCorner.X) < 0.001 And Math.Abs(lCorners(1).StartPoint.Y - oTopLeftCorner.Y) < 0.001 Then
                     oSecondaryCornerVectorComponent.GenerateFromStartPointEndPoint(lCorners(1).StartPoint, lCorners(1).EndPoint)
                  Else
                     oSecondaryCornerVectorComponent.GenerateFromStartPointEndPoint(lCorners(1).EndPoint, lCorners(1).StartPoint)
                  End If
               Case ComponentTypes.Radius
                  If Math.Abs(lCorners(1).StartPoint.X - oTopLeftCorner.X) < 0.001 And Math.Abs(lCorners(1).StartPoint.Y - oTopLeftCorner.Y) < 0.001 Then
                     Dim lRotationAmount As Double
                     If DirectCast(lCorners(1), RadiusComponent).StartAngle - DirectCast(lCorners(1), RadiusComponent).EndAngle < 0.0 Then
                        lRotationAmount = Math.PI / 2
                     Else
                        lRotationAmount = -Math.PI / 2
                     End If
                     oSecondaryCornerVectorComponent.GenerateFromMagnitudeAndDirection(DirectCast(lCorners(1), RadiusComponent).Radius, DirectCast(lCorners(1), RadiusComponent).StartAngle + lRotationAmount)
                  Else
                     Dim lRotationAmount As Double
                     If DirectCast(lCorners(1), RadiusComponent).EndAngle - DirectCast(lCorners(1), RadiusComponent).StartAngle < 0.0 Then
                        lRotationAmount = Math.PI / 2
                     Else
                        lRotationAmount = -Math.PI / 2
                     End If
                     oSecondaryCornerVectorComponent.GenerateFromMagnitudeAndDirection(DirectCast(lCorners(1), RadiusComponent).Radius, DirectCast(lCorners(1), RadiusComponent).EndAngle + lRotationAmount)
                  End If
            End Select

            lPrimaryCornerVector = oPrimaryCornerVectorComponent.Direction
            lSecondaryCornerVector = oSecondaryCornerVectorComponent.Direction

            ' Directions above π are shifted down by 2π so the two can be compared on one signed
            ' range; for example 3π/2 becomes -π/2.
            If lPrimaryCornerVector > Math.PI Then
               lPrimaryCornerVector -= Math.PI * 2
            End If

            If lSecondaryCornerVector > Math.PI Then
               lSecondaryCornerVector -= Math.PI * 2
            End If


            ' The larger direction wins and ties go to lCorners(0). For example, directions 0 and
            ' -π/2 select the component leaving at 0.
            If lSecondaryCornerVector > lPrimaryCornerVector Then
               oStartingComponent = lCorners(1)
            Else
               oStartingComponent = lCorners(0)
            End If
         End If

         If IsNothing(oStartingComponent) = False Then

            ' Makes the chosen component run outward from the corner. A reversed copy replaces the
            ' original at the same index in Components, so the reversal persists even if the final
            ' reorder is skipped.
            Select Case oStartingComponent.ComponentType
               Case ComponentTypes.Line
                  Dim oStartingVector As VectorComponent = DirectCast(oStartingComponent, LineComponent).GetVector
                  Dim oTLCVector As New VectorComponent
                  Dim TLCVectorDirection As Double = oStartingVector.Direction

                  If Math.Abs(oTopLeftCorner.X - oStartingComponent.StartPoint.X) < 0.001 And Math.Abs(oTopLeftCorner.Y - oStartingComponent.StartPoint.Y) < 0.001 Then
                     oTLCVector.GenerateFromStartPointEndPoint(oTopLeftCorner, oStartingComponent.EndPoint)
                  ElseIf Math.Abs(oTopLeftCorner.X - oStartingComponent.EndPoint.X) < 0.001 And Math.Abs(oTopLeftCorner.Y - oStartingComponent.EndPoint.Y) < 0.001 Then
                     oTLCVector.GenerateFromStartPointEndPoint(oTopLeftCorner, oStartingComponent.StartPoint)
                  End If

                  ' The line's own vector is compared with the corner-to-far-end vector; a
                  ' difference above 0.001 radians means the line points into the corner.
                  If Not (Math.Abs(TLCVectorDirection - oTLCVector.Direction) < 0.001) Then
                     Dim lIndex As Integer = Me.Components.IndexOf(oStartingComponent)

                     oStartingComponent = DirectCast(oStartingComponent, LineComponent).GenerateReverseLine

                     If lIndex >= 0 Then
                        Me.Components(lIndex) = oStartingComponent
                     End If
                  End If
               ' An arc already leaves the corner when its SweepAngle equals EndAngle - StartAngle
               ' with the corner at its start, or StartAngle - EndAngle with the corner at its
               ' end, within 0.0001; otherwise it is reversed.
               Case ComponentTypes.Radius
                  Dim oStartingRadius As RadiusComponent = DirectCast(oStartingComponent, RadiusComponent)

                  Dim bReverseLine As Boolean = False

                  If Math.Abs(oTopLeftCorner.X - oStartingComponent.StartPoint.X) < 0.001 And Math.Abs(oTopLeftCorner.Y - oStartingComponent.StartPoint.Y) < 0.001 Then
                     If Not (Math.Abs(oStartingRadius.SweepAngle - (oStartingRadius.EndAngle - oStartingRadius.StartAngle)) < 0.0001) Then
                        bReverseLine = True
                     End If
                  ElseIf Math.Abs(oTopLeftCorner.X - oStartingComponent.EndPoint.X) < 0.001 And Math.Abs(oTopLeftCorner.Y - oStartingComponent.EndPoint.Y) < 0.001 Then
                     If Not (Math.Abs(oStartingRadius.SweepAngle - (oStartingRadius.StartAngle - oStartingRadius.EndAngle)) < 0.0001) Then
                        bReverseLine = True
                     End If
                  End If

                  If bReverseLine = True Then
                     Dim lIndex As Integer = Me.Components.IndexOf(oStartingComponent)
                     oStartingComponent = DirectCast(oStartingComponent, RadiusComponent).GenerateReverseLine

                     If lIndex >= 0 Then
                        Me.Components(lIndex) = oStartingComponent
                     End If
                  End If
            End Select


            ' Each pass asks for the component joined to the end of the last one added, up to
            ' Count - 1 times. Components already in the chain are skipped. If a link is missing,
            ' later passes repeat the same query.
            lReturnComponents.Add(oStartingComponent)
            For i As Integer = 1 To Me.Components.Count - 1
               Dim oNextComponent As IComponent = Me.GetPairedComponent(lReturnComponents(lReturnComponents.Count - 1))
               If IsNothing(oNextComponent) = False And lReturnComponents.Contains(oNextComponent) = False Then
                  lReturnComponents.Add(oNextComponent)
               End If
            Next

            ' The list is rewritten only when the chain reaches every component; otherwise the
            ' original order stays, but any reversals already written into Components remain.
            If lReturnComponents.Count = Me.Components.Count Then
               ' AutoGenerateComponenets is turned off while the list is cleared and refilled, and
               ' set back to True only if it was True before; keep this bracket around any change
               ' to the list here.
               Dim bAutoGeneateComponents As Boolean = False
               If Me.AutoGenerateComponenets = True Then
                  Me.AutoGenerateComponenets = False
                  bAutoGeneateComponents = True
               End If
               Me.Components.Clear()

               For Each oComponent As IComponent In lReturnComponents
                  Me.Components.Add(oComponent)
               Next

               If bAutoGeneateComponents = True Then
                  Me.AutoGenerateComponenets = True
               End If
            End If
         End If
      End If
   End Sub

   ''' <summary>
   ''' Returns the first other component whose start meets SourceComponent's end within 0.001.
   ''' Failing that, it takes one whose end meets it, swaps that component in Components for its
   ''' reversed copy and returns the copy, so a line or radius returned always starts at
   ''' SourceComponent's end. Gives Nothing when no neighbour exists.
   ''' </summary>
   Private Function GetPairedComponent(ByVal SourceComponent As IComponent) As IComponent
      Dim oReturnComponent As IComponent = Nothing

      If IsNothing(oReturnComponent) = True Then
         For Each oComponent As IComponent In Me.Components
            If oComponent IsNot SourceComponent AndAlso (Math.Abs(oComponent.StartPoint.X - SourceComponent.EndPoint.X) < 0.001 And Math.Abs(oComponent.StartPoint.Y - SourceComponent.EndPoint.Y) < 0.001) Then
               oReturnComponent = oComponent
               Exit For
            End If
         Next
      End If

      If IsNothing(oReturnComponent) = True Then
         Dim oReversedIndex As Integer = -1
         For Each oComponent As IComponent In Me.Components
            If oComponent IsNot SourceComponent AndAlso (Math.Abs(oComponent.EndPoint.X - SourceComponent.EndPoint.X) < 0.001 And Math.Abs(oComponent.EndPoint.Y - SourceComponent.EndPoint.Y) < 0.001) Then
               ' Only line and radius components are reversed; any other type is returned as
               ' found, and oReversedIndex stays -1 so the list is not touched.
               Select Case oComponent.ComponentType
                  Case ComponentTypes.Line
                     oReversedIndex = Me.Components.IndexOf(oComponent)
                     oComponent = DirectCast(oComponent, LineComponent).GenerateReverseLine
                  Case ComponentTypes.Radius
                     oReversedIndex = Me.Components.IndexOf(oComponent)
                     oComponent = DirectCast(oComponent, RadiusComponent).GenerateReverseLine
               End Select
               oReturnComponent = oComponent
               Exit For
            End If
         Next

         ' The write happens after the loop, so the collection being iterated is not changed
         ' during the For Each.
         If oReversedIndex >= 0 Then
            Me.Components(oReversedIndex) = oReturnComponent
         End If
      End If

      Return oReturnComponent
   End Function

   ''' <summary>
   ''' Visits the components cyclically, pairing the last with the first. Only radius-to-radius
   ''' pairs are touched. An EndAngle within 0.0001 of the next arc's StartAngle is set exactly
   ''' equal; for example, 1.57075 next to 1.5708 becomes 1.5708. Angles are compared without
   ''' looking at centres, and line components are left unchanged.
   ''' </summary>
   Public Sub CloseGapErrors()
      If Me.Components.Count > 0 Then
         For i As Integer = 0 To Me.Components.Count - 1
            Dim oNextComponent As IComponent = Nothing

            If i = Me.Components.Count - 1 Then
               oNextComponent = Me.Components(0)
            Else
               oNextComponent = Me.Components(i + 1)
            End If
            Select Case Me.Components(i).ComponentType
               Case ComponentTypes.Line

               Case ComponentTypes.Radius
                  If oNextComponent.ComponentType = ComponentTypes.Radius Then
                     If Math.Abs(DirectCast(Me.Components(i), RadiusComponent).EndAngle - DirectCast(oNextComponent, RadiusComponent).StartAngle) < 0.0001 Then
                        DirectCast(Me.Components(i), RadiusComponent).EndAngle = DirectCast(oNextComponent, RadiusComponent).StartAngle
                     End If
                  End If
            End Select
         Next
      End If

   End Sub

   ''' <summary>
   ''' Single pass that merges touching collinear lines and touching arcs with matching BrabeRen
   ''' coordinates. The kept component is stretched in place and the absorbed one is marked for
   ''' removal. Kept components keep their relative order.
   ''' </summary>
   Public Sub SimplifyComponents()
      Dim oNewComponentList As New List(Of IComponent)
      Dim oRemovalList As New List(Of IComponent)
      For Each oComponent As IComponent In Me.Components
         ' Components already absorbed into an earlier one are skipped, and oNewComponentList
         ' stops a later component from absorbing one that was already kept.
         If oRemovalList.Contains(oComponent) = False Then
            Select Case oComponent.ComponentType
               Case ComponentTypes.Line
                  Dim oLineVector As New VectorComponent
                  oLineVector = DirectCast(oComponent, LineComponent).GetVector

                  For Each oOtherComponent As IComponent In Me.Components
                     If oComponent IsNot oOtherComponent AndAlso oNewComponentList.Contains(oOtherComponent) = False Then
                        Select Case oOtherComponent.ComponentType
                           Case ComponentTypes.Line
                              Dim oOtherLineVector As New VectorComponent
                              oOtherLineVector = DirectCast(oOtherComponent, LineComponent).GetVector

                              ' If the other line ends where this one starts and both have the
                              ' same AbsoluteDirection within 0.001, this start moves back to the
                              ' other's start. Because oComponent changes during the inner loop,
                              ' later segments can chain on. For the order A-B, B-C, C-D, the
                              ' first line grows to A-D. If C-D precedes B-C in the list, it is
                              ' passed before B is extended, and it survives as a separate line.
                              If Math.Abs(oComponent.StartPoint.X - oOtherComponent.EndPoint.X) < 0.001 And Math.Abs(oComponent.StartPoint.Y - oOtherComponent.EndPoint.Y) < 0.001 Then
                                 If Math.Abs(oLineVector.AbsoluteDirection - oOtherLineVector.AbsoluteDirection) < 0.001 Then
                                    oComponent.StartPoint = oOtherComponent.StartPoint
                                    oRemovalList.Add(oOtherComponent)
                                 End If
                              ElseIf Math.Abs(oComponent.EndPoint.X - oOtherComponent.StartPoint.X) < 0.001 And Math.Abs(oComponent.EndPoint.Y - oOtherComponent.StartPoint.Y) < 0.001 Then
                                 If Math.Abs(oLineVector.AbsoluteDirection - oOtherLineVector.AbsoluteDirection) < 0.001 Then
                                    oComponent.EndPoint = oOtherComponent.EndPoint
                                    oRemovalList.Add(oOtherComponent)
                                 End If
                              End If
                        End Select
                     End If
                  Next
               Case ComponentTypes.Radius
                  For Each oOtherComponent As IComponent In Me.Components
                     If oComponent IsNot oOtherComponent AndAlso oOtherComponent.ComponentType = ComponentTypes.Radius AndAlso oNewComponentList.Contains(oOtherComponent) = False Then
                        ' Arcs merge only when their BrabeRen points agree within 0.001 and one's
                        ' start touches the other's end; the kept arc takes over the absorbed
                        ' arc's StartAngle or EndAngle.
                        If Math.Abs(DirectCast(oComponent, RadiusComponent).BrabeRen.X - DirectCast(oOtherComponent, RadiusComponent).BrabeRen.X) < 0.001 And Math.Abs(DirectCast(oComponent, RadiusComponent).BrabeRen.Y - DirectCast(oOtherComponent, RadiusComponent).BrabeRen.Y) < 0.001 Then
                           If Math.Abs(DirectCast(oComponent, RadiusComponent).StartPoint.X - DirectCast(oOtherComponent, RadiusComponent).EndPoint.X) < 0.001 And Math.Abs(DirectCast(oComponent, RadiusComponent).StartPoint.Y - DirectCast(oOtherComponent, RadiusComponent).EndPoint.Y) < 0.001 Then
                              DirectCast(oComponent, RadiusComponent).StartAngle = DirectCast(oOtherComponent, RadiusComponent).StartAngle
                              oRemovalList.Add(oOtherComponent)
                           ElseIf Math.Abs(DirectCast(oComponent, RadiusComponent).EndPoint.X - DirectCast(oOtherComponent, RadiusComponent).StartPoint.X) < 0.001 And Math.Abs(DirectCast(oComponent, RadiusComponent).EndPoint.Y - DirectCast(oOtherComponent, RadiusComponent).StartPoint.Y) < 0.001 Then
                              DirectCast(oComponent, RadiusComponent).EndAngle = DirectCast(oOtherComponent, RadiusComponent).EndAngle
                              oRemovalList.Add(oOtherComponent)
                           End If
                        End If
                     End If
                  Next
            End Select

            oNewComponentList.Add(oComponent)
         End If
      Next

      ' Components is cleared and refilled rather than replaced, so any reference callers hold to
      ' the list sees the simplified contents.
      Me.Components.Clear()
      For Each oComponent As IComponent In oNewComponentList
         Me.Components.Add(oComponent)
      Next
   End Sub

   ''' <summary>
   ''' The base version returns an empty metadata object; derived parametrics override it to
   ''' describe themselves.
   ''' </summary>
   Public Overridable Function GenerateMetadataInformation() As TwoDimensionalShapeMetadata
      Return New TwoDimensionalShapeMetadata
   End Function

   ''' <summary>
   ''' Writes the backing field directly, so nothing in the Width property setter runs; the same
   ''' holds for SetHeight below.
   ''' </summary>
   Protected Sub SetWidth(ByVal NewWidth As Double)
      Me.dWidth = NewWidth
   End Sub
   Protected Sub SetHeight(ByVal NewHeight As Double)
      Me.dHeight = NewHeight
   End Sub

   ''' <summary>
   ''' Does nothing when PointsAreEqual reports the two points equal. Otherwise it moves every
   ''' component and only then recomputes the parametric's properties from the moved components.
   ''' </summary>
   Public Overridable Sub Translate(ByVal ReferencePoint As PointD, ByVal DestinationPoint As PointD) Implements IAdvancedDrawingParametric.Translate
      If SharedLibrary.MathHelpers.PointsAreEqual(ReferencePoint, DestinationPoint) = False Then
         For Each oComponent As IComponent In Me.Components
            oComponent.Translate(ReferencePoint, DestinationPoint)
         Next

         Me.RecalcuatePropertiesFromComponents()
      End If
   End Sub

   ''' <summary>
   ''' The scale is applied about the origin, and both factors are narrowed to Single by the Matrix
   ''' API. For factors 2 and 0.5, the point (10, 4) becomes (20, 2). The results come from
   ''' GetTransformedComponent, and this object's Components list is not rewritten.
   ''' </summary>
   Public Overridable Function GetScaledComponents(ByVal WidthScaleFactor As Double, ByVal HeightScaleFactor As Double) As IComponent() Implements IAdvancedDrawingParametric.GetScaledComponents
      Dim componentList As New List(Of IComponent)
      Dim transform As New System.Drawing.Drawing2D.Matrix
      transform.Scale(CSng(WidthScaleFactor), CSng(HeightScaleFactor))

      For Each component As IComponent In Me.Components
         componentList.Add(component.GetTransformedComponent(transform))
      Next
      transform.Dispose()

      Return componentList.ToArray
   End Function

   ''' <summary>
   ''' Builds the list from last to first and reverses each entry, so a chain A-B, B-C becomes C-B,
   ''' B-A. Components that are neither lines nor radii are left out, and Components itself is
   ''' unchanged.
   ''' </summary>
   Public Function GetReversedComponents() As IComponent()
      Dim lNewComponets As New System.Collections.Generic.List(Of IComponent)

      For i As Integer = Me.Components.Count - 1 To 0 Step -1
         Select Case Me.Components(i).ComponentType
            Case ComponentTypes.Line
               lNewComponets.Add(DirectCast(Me.Components(i), LineComponent).GenerateReverseLine)
            Case ComponentTypes.Radius
               lNewComponets.Add(DirectCast(Me.Components(i), RadiusComponent).GenerateReverseLine)
         End Select
      Next

      Return lNewComponets.ToArray
   End Function

   ''' <summary>
   ''' Ray-casting test: a horizontal segment runs 5000 units to the right of the point, and an odd
   ''' number of crossings means inside. A point in the middle of a square crosses one edge, giving
   ''' True; a point left of it crosses two, giving False. Boundaries more than 5000 units to the
   ''' right are not counted.
   ''' </summary>
   Public Overridable Function IsPointInside(ByVal SourcePoint As PointD) As Boolean Implements IAdvancedDrawingParametric.IsPointInside
      Dim exteriorLine As New LineComponent(SourcePoint, New PointD(SourcePoint.X + 5000, SourcePoint.Y), False)

      Dim intersectionPoints As List(Of PointD) = exteriorLine.GetIntersectionPoints(Me.Components.ToArray)

      If intersectionPoints.Count Mod 2 = 0 Then
         Return False
      Else
         Return True
      End If
   End Function

   ''' <summary>
   ''' Compares the StartX-EndX extents of the two parametrics using RangesOverlap; OverlapsY does
   ''' the same with the Y extents.
   ''' </summary>
   Public Function OverlapsX(ByVal adp As AAdvacnedDrawingParametric) As Boolean
      Return TormeVex.GeneralMath.RangesOverlap(Me.StartX, Me.EndX, adp.StartX, adp.EndX)
   End Function

   Public Function OverlapsY(ByVal adp As AAdvacnedDrawingParametric) As Boolean
      Return TormeVex.GeneralMath.RangesOverlap(Me.StartY, Me.EndY, adp.StartY, adp.EndY)
   End Function

#End Region

End Class
