Imports WeltaRia.ExtendedFunctions

Imports System.ComponentModel
Imports ZALDETIA.Controls.RenderControl.Primes


Partial Public MustInherit Class AAdvacnedDrawingParametric
  Inherits ASerializableADP
  Implements INotifyPropertyChanged, IAdvancedDrawingParametric


#Region " Fields "
  Private oFaceLocationReferencePoint As PointD
  Private oAssignedWindow As AWindow
  Private oAssignedWindowset As AWindowset
  Private oAssignedWindowGroup As AWindowGroup
  Private oAssignedMull As Mull
  Private oDimensionReportingSettings As StandardDimensionReportingLocations
  Private oFillStyle As PrimeFill
  Private oParentParametric As AContainerParametric
  Private oParentADP As AAdvacnedDrawingParametric
#End Region

#Region " Declares "
  Public Shared ReadOnly Property SupportedShapes As ExtendedShapes()
    Get
      ' A new array is built on every call, so a caller may change the one it gets without
      ' affecting other callers or later calls, at the cost of one allocation per read.
      Return New ExtendedShapes() {ExtendedShapes.Rectangle,
                                   ExtendedShapes.RightTriangle,
                                   ExtendedShapes.ExtendedRightTriangle,
                                   ExtendedShapes.IsoscelesTriangle,
                                   ExtendedShapes.ExtendedIsoscelesTriangle,
                                   ExtendedShapes.ClippedCorner,
                                   ExtendedShapes.DoubleClippedCorner,
                                   ExtendedShapes.Octagon,
                                   ExtendedShapes.Hexagon,
                                   ExtendedShapes.Diamond,
                                   ExtendedShapes.HalfRound,
                                   ExtendedShapes.ExtendedHalfRound,
                                   ExtendedShapes.Eyebrow,
                                   ExtendedShapes.ExtendedEyebrow,
                                   ExtendedShapes.QuarterRound,
                                   ExtendedShapes.ExtendedQuarterRound,
                                   ExtendedShapes.QuarterEyebrow,
                                   ExtendedShapes.ExtendedQuarterEyebrow,
                                   ExtendedShapes.GothicEyebrow,
                                   ExtendedShapes.ExtendedGothicEyebrow,
                                   ExtendedShapes.FullCircle,
                                   ExtendedShapes.StandardHorizontalRect,
                                   ExtendedShapes.StandardVerticalRect,
                                   ExtendedShapes.ArchOutArchIn,
                                   ExtendedShapes.RectOutArchIn,
                                   ExtendedShapes.ArchOutRectIn,
                                   ExtendedShapes.InvArchOutInvArchIn,
                                   ExtendedShapes.RectOutInvArchIn,
                                   ExtendedShapes.InvArchOutRectIn,
                                   ExtendedShapes.ArchOutInvArchIn,
                                   ExtendedShapes.OgeeOutOgeeIn,
                                   ExtendedShapes.RectOutOgeeIn,
                                   ExtendedShapes.OgeeOutRectIn,
                                   ExtendedShapes.InvOgeeOutInvOgeeIn,
                                   ExtendedShapes.RectOutInvOgeeIn,
                                   ExtendedShapes.InvOgeeOutRectIn,
                                   ExtendedShapes.FrenchOgeeOutFrenchOgeeIn,
                                   ExtendedShapes.RectOutFrenchOgeeIn,
                                   ExtendedShapes.FrenchOgeeOutRectIn,
                                   ExtendedShapes.BulletRail,
                                   ExtendedShapes.ArchDefRectOutArchDefRectIn,
                                   ExtendedShapes.PeakedOutInvPeakedIn,
                                   ExtendedShapes.TrueCircleRail}
    End Get
  End Property

  Public Shared Function IsShapeSupported(ByVal SourceShape As ExtendedShapes) As Boolean
    ' The array is copied into a list on each call just to use Contains, a linear scan over the
    ' entries above. Any shape not listed, including one added to the enum later, returns False.
    Dim lSupportedShapes As List(Of ExtendedShapes) = New List(Of ExtendedShapes)(SupportedShapes)
    If lSupportedShapes.Contains(SourceShape) Then Return True

    Return False
  End Function

  ''' <summary>
  ''' Used to order the parametrics by start Y, then by start X.
  ''' </summary>
  ''' <param name="x">The first parametric to compare.</param>
  ''' <param name="y">The second parametric to compare.</param>
  Public Shared Function CompareStartYStartX(ByVal x As AAdvacnedDrawingParametric, ByVal y As AAdvacnedDrawingParametric) As Integer
    ' Nothing sorts before any parametric, so nulls gather at the front of an ascending sort.
    ' Two nulls compare equal, which keeps the ordering consistent as Sort requires.
    If (x Is Nothing) Then
      If (y Is Nothing) Then
        ' If x is null and y is null, they're equal. 
        Return 0
      Else
        ' If x is null and y is not null, y is greater. 
        Return -1
      End If

    Else
      ' If x is not null...
      If (y Is Nothing) Then
        ' ...and y is null, x is greater.
        Return 1
      Else
        ' Compare by start y first.
        Dim yCompare As Integer = x.StartY.CompareTo(y.StartY)
        ' Y is the primary key and X only breaks ties. Parametrics sharing a start Y come out
        ' left to right. For example, starts (5,0), (2,0) and (1,3) sort as (2,0), (5,0), (1,3).
        ' Double.CompareTo ranks NaN below every number and equal to another NaN, so a NaN
        ' coordinate also sorts first and does not break the sort. Items equal on both keys
        ' return 0, and List.Sort does not promise to keep their original order.
        If yCompare = 0 Then
          ' If the start Y values are equal, compare start X.
          Return x.StartX.CompareTo(y.StartX)
        Else
          ' Otherwise return y.
          Return yCompare
        End If
      End If

    End If
  End Function


  ''' <summary>
  ''' Used to order the parametrics by start X.
  ''' </summary>
  Public Shared Function CompareStartX(ByVal x As AAdvacnedDrawingParametric, ByVal y As AAdvacnedDrawingParametric) As Integer
    ' This has the same null rule as CompareStartYStartX, so the comparers can be swapped
    ' without moving where nulls land. The signature fits Comparison(Of
    ' AAdvacnedDrawingParametric), so it can be passed to List.Sort with AddressOf. Only X is
    ' compared, so items with equal X return 0 whatever their Y.
    If (x Is Nothing) Then
      If (y Is Nothing) Then
        ' If x is null and y is null, they're equal. 
        Return 0
      Else
        ' If x is null and y is not null, y is greater. 
        Return -1
      End If

    Else
      ' If x is not null...
      If (y Is Nothing) Then
        ' ...and y is null, x is greater.
        Return 1
      Else
        ' ...and y is not null, compare the X coordinates.
        Return x.StartX.CompareTo(y.StartX)
      End If

    End If
  End Function


  ''' <summary>
  ''' Used to order the parametrics by start Y.
  ''' </summary>
  Public Shared Function CompareStartY(ByVal x As AAdvacnedDrawingParametric, ByVal y As AAdvacnedDrawingParametric) As Integer
    ' Only Y is compared, so equal Y values return 0 and their relative order after List.Sort is
    ' not guaranteed. Use CompareStartYStartX when rows must also run left to right.
    If (x Is Nothing) Then
      If (y Is Nothing) Then
        ' If x is null and y is null, they're equal. 
        Return 0
      Else
        ' If x is null and y is not null, y is greater. 
        Return -1
      End If

    Else
      ' If x is not null...
      If (y Is Nothing) Then
        ' ...and y is null, x is greater.
        Return 1
      Else
        ' ...and y is not null, compare the Y coordinates.
        Return x.StartY.CompareTo(y.StartY)
      End If

    End If
  End Function
#End Region

#Region " Events "
  ''' <summary>
  ''' This is the INotifyPropertyChanged member, so data binding listens on it. Property setters
  ''' must raise it with the exact property name for bound views to refresh.
  ''' </summary>
  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


  Public Event DimensionChanged As DimensionChangedEventHandler
  Public Event Recalculated As RecalculatedEventHandler
  Public Event SubParametricAdded As SubParametricAddedEventHandler
  Public Event SubParametricRemoved As SubParametricRemovedEventHandler
  Public Event DefaultPropertyRequested As DefaultPropertyRequestedEventHandler
  Public Event SyncToWindowRequested As SyncToWindowRequestedEventHandler

  Public Event AssignedWindowChanged As AssignedWindowChangedEventHandler
  Public Event AssignedWindowsetChanged As AssignedWindowsetChangedEventHandler
  Public Event AssignedWindowGroupChanged As AssignedWindowGroupChangedEventHandler
  Public Event AssignedMullChanged As AssignedMullChangedEventHandler

  Public Event ValidationErrorOccured As ValidationErrorOccuredEventHandler
#End Region


End Class
