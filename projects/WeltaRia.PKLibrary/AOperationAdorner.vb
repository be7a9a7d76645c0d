'This is really a general operation adorner that applies to the ADP.  Not a member of an AAdvancedDrawingParametric.

Public MustInherit Class AOperationAdorner
    Inherits AADPAdorner

    ''' <summary>
    ''' Every operation adorner starts on the "Operation" layer with draw order 1000; a subclass
    ''' that needs other settings changes them after this base call.
    ''' </summary>
    Public Sub New(ByVal NewAdorningADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAdorningADP)
        Me.DrawingSettings.LayerName = "Operation"
        Me.DrawingSettings.LayerDrawOrder = 1000
    End Sub

    ''' <summary>
    ''' Subclasses override this to report their kind; the base returns NotSpecified and
    ''' SwingingOperationAdorner returns Swinging.
    ''' </summary>
    Public Overridable ReadOnly Property GeneralOperationType() As GeneralOperationTypes
        Get
            Return GeneralOperationTypes.NotSpecified
        End Get
    End Property
    ''' <summary>
    ''' NotSpecified is 0, the value of an unset Integer; Swinging and Sliding follow as 1 and 2.
    ''' </summary>
    Public Enum GeneralOperationTypes As Integer
        NotSpecified = 0
        Swinging
        Sliding
    End Enum
End Class

''' <summary>
''' Draws two open lines, each from a corner on the hinge side of the adorned ADP's bounds to one
''' apex on the opposite side, and rebuilds them in Components on every Recalculate.
''' </summary>
Public Class SwingingOperationAdorner
    Inherits AOperationAdorner
    Public Sub New(ByVal NewAdorningADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAdorningADP)
        Me.CloseShape = False
    End Sub
    Public Sub New(ByVal NewAdorningADP As AAdvacnedDrawingParametric, ByVal NewSwingingDirection As SwingingDirections)
        ' Chaining to the one-argument constructor applies the layer settings and CloseShape
        ' first; the direction is then set through the property, so PropertyChanged is raised.
        Me.New(NewAdorningADP)
        Me.SwingingDirection = NewSwingingDirection
    End Sub

    ''' <summary>
    ''' With NotSpecified, Recalculate matches no Case and leaves Components empty.
    ''' </summary>
    Private oSwingingDirection As SwingingDirections = SwingingDirections.NotSpecified
    Public Property SwingingDirection() As SwingingDirections
        Get
            Return oSwingingDirection
        End Get
        Set(ByVal value As SwingingDirections)
            oSwingingDirection = value
            OnPropertyChanged("SwingingDirection")
        End Set
    End Property
    Public Overrides ReadOnly Property GeneralOperationType() As AOperationAdorner.GeneralOperationTypes
        Get
            Return GeneralOperationTypes.Swinging
        End Get
    End Property

    ''' <summary>
    ''' Components is cleared first so each call rebuilds the lines from scratch. A ray cast across
    ''' the middle finds the apex, then a ray from each hinge-side corner toward that apex moves the
    ''' corner to the nearest outline it meets. The probe lines are used only for their
    ''' intersections and are never added to Components.
    ''' </summary>
    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        Me.Components.Clear()
        Dim sngMax As Double
        Select Case Me.SwingingDirection
            Case SwingingDirections.Left
                Dim bndsADP As BoundsD = Me.AdorningADP.GetBounds
                'Looking for the approximate end of where the hinges would exist
                Dim ptTopRight As New PointD(bndsADP.Right, bndsADP.Top)
                Dim ptBottomRight As New PointD(bndsADP.Right, bndsADP.Bottom)
                ' Fallback apex if the middle ray meets nothing: x is Left and y is Bottom + (Top
                ' - Bottom), which equals Top; with bounds Left 0, Right 10, Bottom 0, Top 20 that
                ' is (0, 20).
                Dim ptBottomCenterOutside As New PointD(bndsADP.Left, bndsADP.Bottom + (bndsADP.Top - bndsADP.Bottom))
                ' Horizontal ray at mid-height from the right edge to the left edge; for those
                ' bounds it runs from (10, 10) to (0, 10).
                Dim LineToCheckCenter As New LineComponent(New PointD(bndsADP.Right, bndsADP.Bottom + (bndsADP.Top - bndsADP.Bottom) / 2.0), New PointD(bndsADP.Left, bndsADP.Bottom + (bndsADP.Top - bndsADP.Bottom) / 2.0), False)
                ' Starting at Single.MinValue lets the first hit win, and the loop keeps the hit
                ' farthest from the right edge; hits at x 9 and x 1 give distances 1 and 9, so the
                ' apex becomes (1, 10).
                sngMax = [Single].MinValue

                For Each ipPoint As PointD In LineToCheckCenter.GetIntersectionPoints(Me.AdorningADP.Components.ToArray)
                    Dim vecToIp As New VectorComponent
                    vecToIp.GenerateFromStartPointEndPoint(LineToCheckCenter.StartPoint, ipPoint)
                    If vecToIp.Magnitude > sngMax Then
                        ptBottomCenterOutside = ipPoint
                        sngMax = vecToIp.Magnitude
                    End If
                Next
                ' Ray from the top corner to the apex; the hit nearest the corner replaces it, so
                ' the drawn line starts at the first outline it crosses.
                Dim LineToCheckTopEdge As New LineComponent(ptTopRight, ptBottomCenterOutside, False)
                ' Reset to Single.MaxValue because these loops look for the smallest distance;
                ' with no hit the corner stays at the bounds corner.
                sngMax = [Single].MaxValue
                For Each ipPoint As PointD In LineToCheckTopEdge.GetIntersectionPoints(Me.AdorningADP.Components.ToArray)
                    Dim vecToIp As New VectorComponent
                    vecToIp.GenerateFromStartPointEndPoint(LineToCheckTopEdge.StartPoint, ipPoint)
                    If vecToIp.Magnitude < sngMax Then
                        ptTopRight = ipPoint
                        sngMax = vecToIp.Magnitude
                    End If
                Next
                Dim LineToCheckBottomEdge As New LineComponent(ptBottomRight, ptBottomCenterOutside, False)
                sngMax = [Single].MaxValue
                For Each ipPoint As PointD In LineToCheckBottomEdge.GetIntersectionPoints(Me.AdorningADP.Components.ToArray)
                    Dim vecToIp As New VectorComponent
                    vecToIp.GenerateFromStartPointEndPoint(LineToCheckBottomEdge.StartPoint, ipPoint)
                    If vecToIp.Magnitude < sngMax Then
                        ptBottomRight = ipPoint
                        sngMax = vecToIp.Magnitude
                    End If
                Next
                ' Only these two lines are kept; unlike the probes they pass True as the third
                ' argument.
                Me.Components.Add(New LineComponent(ptTopRight, ptBottomCenterOutside, True))
                Me.Components.Add(New LineComponent(ptBottomRight, ptBottomCenterOutside, True))
            ' Mirror of the Left case: the corners are on the left edge, the middle ray runs left
            ' to right, and the apex is sought toward the right side, falling back to the
            ' top-right corner.
            Case SwingingDirections.Right
                Dim bndsADP As BoundsD = Me.AdorningADP.GetBounds
                Dim ptTopLeft As New PointD(bndsADP.Left, bndsADP.Top)
                Dim ptBottomLeft As New PointD(bndsADP.Left, bndsADP.Bottom)
                Dim ptBottomCenterOutside As New PointD(bndsADP.Right, bndsADP.Bottom + (bndsADP.Top - bndsADP.Bottom))
                Dim LineToCheckCenter As New LineComponent(New PointD(bndsADP.Left, bndsADP.Bottom + (bndsADP.Top - bndsADP.Bottom) / 2.0), New PointD(bndsADP.Right, bndsADP.Bottom + (bndsADP.Top - bndsADP.Bottom) / 2.0), False)
                LineToCheckCenter.KeepColorWhenSelected = True
                sngMax = [Single].MinValue

                For Each ipPoint As PointD In LineToCheckCenter.GetIntersectionPoints(Me.AdorningADP.Components.ToArray)
                    Dim vecToIp As New VectorComponent
                    vecToIp.GenerateFromStartPointEndPoint(LineToCheckCenter.StartPoint, ipPoint)
                    If vecToIp.Magnitude > sngMax Then
                        ptBottomCenterOutside = ipPoint
                        sngMax = vecToIp.Magnitude
                    End If
                Next
                Dim LineToCheckTopEdge As New LineComponent(ptTopLeft, ptBottomCenterOutside, False)
                sngMax = [Single].MaxValue
                For Each ipPoint As PointD In LineToCheckTopEdge.GetIntersectionPoints(Me.AdorningADP.Components.ToArray)
                    Dim vecToIp As New VectorComponent
                    vecToIp.GenerateFromStartPointEndPoint(LineToCheckTopEdge.StartPoint, ipPoint)
                    If vecToIp.Magnitude < sngMax Then
                        ptTopLeft = ipPoint
                        sngMax = vecToIp.Magnitude
                    End If
                Next
                Dim LineToCheckBottomEdge As New LineComponent(ptBottomLeft, ptBottomCenterOutside, False)
                sngMax = [Single].MaxValue
                For Each ipPoint As PointD In LineToCheckBottomEdge.GetIntersectionPoints(Me.AdorningADP.Components.ToArray)
                    Dim vecToIp As New VectorComponent
                    vecToIp.GenerateFromStartPointEndPoint(LineToCheckBottomEdge.StartPoint, ipPoint)
                    If vecToIp.Magnitude < sngMax Then
                        ptBottomLeft = ipPoint
                        sngMax = vecToIp.Magnitude
                    End If
                Next
                Me.Components.Add(New LineComponent(ptTopLeft, ptBottomCenterOutside, True))
                Me.Components.Add(New LineComponent(ptBottomLeft, ptBottomCenterOutside, True))

        End Select

    End Sub
    ''' <summary>
    ''' Builds a fresh adorner for the given ADP through the one-argument constructor, so it starts
    ''' with SwingingDirection NotSpecified.
    ''' </summary>
    Protected Overrides Function GetClonedInstance(ByVal SourceAdorningADP As AAdvacnedDrawingParametric) As AAdvacnedDrawingParametric
        Return New SwingingOperationAdorner(SourceAdorningADP)
    End Function
    ''' <summary>
    ''' Appends a SwingingDirection element whose value attribute is the enum's integer, so Right is
    ''' written as "2"; LoadCustomSerialization reads the same element back.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)
        Writer.WriteStartElement("SwingingDirection")
        Writer.WriteAttributeString(SerializationAttributeValue, CInt(Me.SwingingDirection).ToString)
        Writer.WriteEndElement()
    End Sub
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim sError As String = ""
        Select Case SourceNode.Name
            Case "SwingingDirection"
                ' CType from String to the enum goes through an integer conversion, so "2" becomes
                ' Right, while non-numeric text such as "Right" throws InvalidCastException.
                Me.SwingingDirection = CType(FoundStandardValue, SwingingDirections)
            Case Else
                ' Any other node goes to the base loader, whose error text is returned; the
                ' SwingingDirection case itself reports no error.
                sError &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select
        Return sError
    End Function
    ''' <summary>
    ''' Saved data holds these integers, so reordering or renumbering the members changes how stored
    ''' adorners load.
    ''' </summary>
    Public Enum SwingingDirections As Integer
        NotSpecified = 0
        Left
        Right
    End Enum

End Class
