' Holds the display settings of a dimension annotation for one target component and turns them
' into drawing primitives. Each property setter stores a new value and raises PropertyChanged
' through OnPropertyChanged only when the value actually differs. DrawMe reads the target's start
' and end points and can shift the line sideways by Offset. It places Text centred on the line's
' midpoint at the line's angle, then splits the line where it crosses the text's box. Visible
' pieces, end ticks and the text are returned, while the pieces lying under the text go out
' through the ByRef argument.
Imports System.ComponentModel
Imports System.Drawing
Imports ZALDETIA.Controls

Public MustInherit Class ADimensionComponent
    Implements IDimensionComponent, INotifyPropertyChanged

#Region "  Instance Variables  "

    ''' <summary>
    ''' Component being dimensioned; DrawMe reads its start point, end point, type and
    ''' intersections, so it must be set before drawing.
    ''' </summary>
    Private oTargetComponent As IComponent = Nothing
    Private oReportType As DimensionReportingTypes = DimensionReportingTypes.Length
    Private oTextOrientation As DimensionTextOrientations = DimensionTextOrientations.MatchAngle
    Private sText As String = String.Empty
    ''' <summary>
    ''' Perpendicular distance the dimension line is drawn away from the target; DrawMe applies it
    ''' only when it is greater than zero.
    ''' </summary>
    Private dOffset As Double = 0.0
    Private fFontSize As Single = 10.0
    Private sFontFamily As String = "Arial"
    Private iFontStyle As Integer = 0
    Private oDimensionColor As Color = Color.White
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#End Region

#Region "  Constructor  "

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor, then assigns through the property, so the change
    ''' event fires even though nothing can have subscribed yet.
    ''' </summary>
    Public Sub New(ByVal NewTargetComponent As IComponent)
        Me.New()
        TargetComponent = NewTargetComponent
    End Sub

#End Region

#Region "  Properties  "

    Public Property TargetComponent() As IComponent Implements IDimensionComponent.TargetComponent
        Get
            Return oTargetComponent
        End Get
        Set(ByVal value As IComponent)
            ' Reference comparison, so assigning the same instance again raises no event.
            If oTargetComponent IsNot value Then
                oTargetComponent = value
                OnPropertyChanged("TargetComponent")
            End If
        End Set
    End Property

    Public Property ReportType() As DimensionReportingTypes Implements IDimensionComponent.ReportType
        Get
            Return oReportType
        End Get
        Set(ByVal value As DimensionReportingTypes)
            If oReportType <> value Then
                oReportType = value
                OnPropertyChanged("ReportType")
            End If
        End Set
    End Property

    Public Property TextOrientation() As DimensionTextOrientations Implements IDimensionComponent.TextOrientation
        Get
            Return oTextOrientation
        End Get
        Set(ByVal value As DimensionTextOrientations)
            If oTextOrientation <> value Then
                oTextOrientation = value
                OnPropertyChanged("TextOrientation")
            End If
        End Set
    End Property

    Public Property Text() As String Implements IDimensionComponent.Text
        Get
            Return sText
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them raises no event.
            If sText <> value Then
                sText = value
                OnPropertyChanged("Text")
            End If
        End Set
    End Property

    Public Property Offset() As Double Implements IDimensionComponent.Offset
        Get
            Return dOffset
        End Get
        Set(ByVal value As Double)
            If dOffset <> value Then
                dOffset = value
                OnPropertyChanged("Offset")
            End If
        End Set
    End Property

    Public Property FontSize() As Single Implements IDimensionComponent.FontSize
        Get
            Return fFontSize
        End Get
        Set(ByVal value As Single)
            If fFontSize <> value Then
                fFontSize = value
                OnPropertyChanged("FontSize")
            End If
        End Set
    End Property

    Public Property FontFamily() As String Implements IDimensionComponent.FontFamily
        Get
            Return sFontFamily
        End Get
        Set(ByVal value As String)
            If sFontFamily <> value Then
                sFontFamily = value
                OnPropertyChanged("FontFamily")
            End If
        End Set
    End Property

    Public Property FontStyle() As Integer Implements IDimensionComponent.FontStyle
        Get
            Return iFontStyle
        End Get
        Set(ByVal value As Integer)
            If iFontStyle <> value Then
                iFontStyle = value
                OnPropertyChanged("FontStyle")
            End If
        End Set
    End Property

    Public Property DimensionColor() As Color Implements IDimensionComponent.DimensionColor
        Get
            Return oDimensionColor
        End Get
        Set(ByVal value As Color)
            If oDimensionColor <> value Then
                oDimensionColor = value
                OnPropertyChanged("DimensionColor")
            End If
        End Set
    End Property

#End Region

#Region "  Methods  "

    ''' <summary>
    ''' This shape is drawn
    ''' </summary>
    ''' <returns>Array of drawn items to be added to the drawing control or whatever you are using</returns>
    ''' <remarks></remarks>
    Public Function DrawMe() As RenderControl.Primes.ADrawItems()
        Dim oHiddenItems() As RenderControl.Primes.ADrawItems = Nothing
        ' Discards the hidden segments; callers that need the parts of the line under the text use
        ' the ByRef overload.
        Return DrawMe(oHiddenItems)
    End Function

    ''' <summary>
    ''' This shape is drawn
    ''' </summary>
    ''' <returns>Array of drawn items to be added to the drawing control or whatever you are using</returns>
    ''' <remarks></remarks>
    Public Overridable Function DrawMe(ByRef HiddenDetails() As RenderControl.Primes.ADrawItems) As RenderControl.Primes.ADrawItems()

        Dim oReturnDraw As New List(Of RenderControl.Primes.ADrawItems)
        Dim oUseComponent As IComponent = TargetComponent
        Dim oUseVector As New VectorComponent
        Dim oLeftEnd As New VectorComponent
        Dim oRightEnd As New VectorComponent
        ' This direction drives the perpendicular offset, the end ticks and the text angle; it
        ' comes from the unshifted target, which is parallel to any shifted copy.
        oUseVector.GenerateFromStartPointEndPoint(oUseComponent.StartPoint, oUseComponent.EndPoint)

        Select Case oUseComponent.ComponentType

            Case ComponentTypes.Line

                ' Moves both end points by the same vector at Direction minus a quarter turn,
                ' giving a parallel copy at distance Offset; the stored target itself is left
                ' unchanged.
                If Offset > 0 Then
                    ' let's move component out first 
                    Dim oDirectionVector As New VectorComponent
                    oDirectionVector.GenerateFromMagnitudeAndDirection(Offset, oUseVector.Direction - 1.5707963267948966)
                    oUseComponent = New LineComponent(oDirectionVector.GetDestinationPoint(oUseComponent.StartPoint), oDirectionVector.GetDestinationPoint(oUseComponent.EndPoint), False)
                End If
                ' we need two ends
                oLeftEnd.GenerateFromMagnitudeAndDirection(2, oUseVector.Direction - 1.5707963267948966)
                ' Together with the left vector this gives ticks reaching 2 units to each side of
                ' the line, 4 units long in all, drawn later at both ends.
                oRightEnd.GenerateFromMagnitudeAndDirection(2, oUseVector.Direction + 1.5707963267948966)

            ' Radius components get the same treatment as lines; any other component type leaves
            ' the end vectors as freshly constructed.
            Case ComponentTypes.Radius
                If Offset > 0 Then
                    ' let's move component out first 
                    Dim oDirectionVector As New VectorComponent
                    oDirectionVector.GenerateFromMagnitudeAndDirection(Offset, oUseVector.Direction - 1.5707963267948966)
                    oUseComponent = New LineComponent(oDirectionVector.GetDestinationPoint(oUseComponent.StartPoint), oDirectionVector.GetDestinationPoint(oUseComponent.EndPoint), False)
                End If
                ' we need two ends
                oLeftEnd.GenerateFromMagnitudeAndDirection(2, oUseVector.Direction - 1.5707963267948966)
                oRightEnd.GenerateFromMagnitudeAndDirection(2, oUseVector.Direction + 1.5707963267948966)

        End Select

        ' create starting text
        Dim oDimensionText As New RenderControl.Primes.DrawText(oUseComponent.StartPoint.X, oUseComponent.StartPoint.Y, FontSize, DimensionColor, Text, FontFamily, 0, FontStyle)
        oDimensionText.ScaleSize = True
        oDimensionText.RotateAtCorner = True
        ' Converts the vector direction from radians to degrees; a direction of pi/2 gives 90.
        oDimensionText.Angle = oUseVector.Direction * (180 / Math.PI)

        ' now let's center it at the source point mid point
        Dim oMidPoint As PointD = oUseComponent.MidPoint
        ' First centring uses the unrotated text rectangle, moving its top-left half its size back
        ' from the midpoint.
        oDimensionText.X1 = oMidPoint.X - (oDimensionText.GetThisPrimeRect.Width / 2)
        oDimensionText.Y1 = oMidPoint.Y - (oDimensionText.GetThisPrimeRect.Height / 2)

        ' get box GPs
        Dim oBoxRect As RectangleF = oDimensionText.GetThisPrimeRect
        Dim oGPA As New PointD(oBoxRect.Left, oBoxRect.Top)
        Dim oGPB As New PointD(oBoxRect.Left, oBoxRect.Bottom)
        Dim oGPC As New PointD(oBoxRect.Right, oBoxRect.Bottom)
        Dim oGPD As New PointD(oBoxRect.Right, oBoxRect.Top)

        Dim oStartPoint As PointF() = {New PointF(oDimensionText.X1, oDimensionText.Y1)}
        Dim oGPs As PointF() = {oGPA.GeneratePointF, oGPB.GeneratePointF, oGPC.GeneratePointF, oGPD.GeneratePointF}
        Dim oRotateMatrix As New Drawing2D.Matrix
        ' Turns the four box corners by the negative text angle about a pivot a quarter of the
        ' width from the left and a quarter of the height from the bottom of the box.
        oRotateMatrix.RotateAt(0 - oDimensionText.Angle, New PointF(oBoxRect.X + (oBoxRect.Width / 4), oBoxRect.Y + (oBoxRect.Height - oBoxRect.Height / 4)))
        oRotateMatrix.TransformPoints(oGPs)

        ' okay now let's rotate the text at 0,0 so stand tall, so to speak
        Dim minX As Double = Double.MaxValue
        Dim maxX As Double = Double.MinValue
        Dim minY As Double = Double.MaxValue
        Dim maxY As Double = Double.MinValue

        ' Axis-aligned bounds of the turned corners; their centre is used next to re-centre the
        ' box and the text on the midpoint.
        For Each oVertice As PointF In oGPs
            ' find min max X and Y's
            If oVertice.X < minX Then
                minX = oVertice.X
            End If
            If oVertice.X > maxX Then
                maxX = oVertice.X
            End If
            If oVertice.Y < minY Then
                minY = oVertice.Y
            End If
            If oVertice.Y > maxY Then
                maxY = oVertice.Y
            End If
        Next

        ' now let's move this item back to our original source center, since it should be back at 0 rotation
        oRotateMatrix.Reset()
        ' Moves the bounds' centre onto the midpoint; X bounds 10 to 30 with midpoint X 50 give a
        ' shift of 50 - 20 = 30. The text origin gets the same translation but no rotation.
        oRotateMatrix.Translate(oMidPoint.X - (minX + ((maxX - minX) / 2)), oMidPoint.Y - (minY + ((maxY - minY) / 2)))
        oRotateMatrix.TransformPoints(oGPs)
        oRotateMatrix.TransformPoints(oStartPoint)
        oRotateMatrix.Dispose()
        oDimensionText.X1 = oStartPoint(0).X
        oDimensionText.Y1 = oStartPoint(0).Y


        ' rebuild our points
        Dim oGeneralPolygon As New GeneralShapeParametric
        ' Closes the four corners into a loop of line components so the dimension line can be
        ' intersected with the text box.
        oGeneralPolygon.Components.Add(New LineComponent(New PointD(oGPs(0)), New PointD(oGPs(1)), False))
        oGeneralPolygon.Components.Add(New LineComponent(New PointD(oGPs(1)), New PointD(oGPs(2)), False))
        oGeneralPolygon.Components.Add(New LineComponent(New PointD(oGPs(2)), New PointD(oGPs(3)), False))
        oGeneralPolygon.Components.Add(New LineComponent(New PointD(oGPs(3)), New PointD(oGPs(0)), False))
        oGeneralPolygon.Shape = ExtendedShapes.NotSpecified
        oGeneralPolygon.Recalculate()

        ' okay now let's look for intersecting points
        Dim oTargetComponent As IComponent = oUseComponent
        Dim oMagnitudeList As New List(Of Double)
        Dim oMagnitudeTranslation As New Dictionary(Of Double, PointD)
        Dim oPointList As New List(Of PointD)
        oPointList.Add(oUseComponent.StartPoint)
        ' The list runs start, crossings with the box, then end; crossings may arrive in any
        ' order, so they are ordered by distance below.
        oPointList.AddRange(oTargetComponent.GetIntersectionPoints(oGeneralPolygon.Components.ToArray))
        oPointList.Add(oUseComponent.EndPoint)
        For Each oItem As PointD In oPointList
            Dim oVector As New VectorComponent
            oVector.GenerateFromStartPointEndPoint(oTargetComponent.StartPoint, oItem)
            oMagnitudeList.Add(oVector.Magnitude)
            ' Distance from the start is the key; a later point at an equal distance is left out
            ' of the map but its distance stays in the list, so both entries resolve to the first
            ' point.
            If oMagnitudeTranslation.ContainsKey(oVector.Magnitude) = False Then
                oMagnitudeTranslation.Add(oVector.Magnitude, oItem)
            End If
        Next

        ' Ascending order makes consecutive entries neighbouring points along the line.
        oMagnitudeList.Sort()
        Dim oLeftEndSubLines As New List(Of RenderControl.Primes.ADrawItems)
        Dim oCenterSubLines As New List(Of RenderControl.Primes.ADrawItems)


        Dim oLeftEndStart As PointD = oLeftEnd.GetDestinationPoint(oUseComponent.StartPoint)
        Dim oRightEndStart As PointD = oRightEnd.GetDestinationPoint(oUseComponent.StartPoint)
        Dim oLeftEndEnd As PointD = oLeftEnd.GetDestinationPoint(oUseComponent.EndPoint)
        Dim oRightEndEnd As PointD = oRightEnd.GetDestinationPoint(oUseComponent.EndPoint)

        ' Ticks across the line at its start and its end, built from the two end vectors.
        oLeftEndSubLines.Add(New RenderControl.Primes.DrawLine(oLeftEndStart.X, oLeftEndStart.Y, oRightEndStart.X, oRightEndStart.Y, 0, DimensionColor, 0))
        oLeftEndSubLines.Add(New RenderControl.Primes.DrawLine(oLeftEndEnd.X, oLeftEndEnd.Y, oRightEndEnd.X, oRightEndEnd.Y, 0, DimensionColor, 0))

        ' Odd steps keep the piece ending at entry t as visible, while even steps after zero send
        ' it to the hidden list. With distances 0, 4, 9, 15 (start, two box crossings, end),
        ' pieces 0–4 and 9–15 are visible and 4–9, inside the text box, is hidden; with no
        ' crossings the whole 0–15 piece is visible.
        For t As Integer = 0 To oMagnitudeList.Count - 1

            If t Mod 2 = 1 Then
                Dim oStart As PointD = oMagnitudeTranslation(oMagnitudeList(t - 1))
                Dim oEnd As PointD = oMagnitudeTranslation(oMagnitudeList(t))
                oLeftEndSubLines.Add(New RenderControl.Primes.DrawLine(oStart.X, oStart.Y, oEnd.X, oEnd.Y, 0, DimensionColor, 0))
            ElseIf t > 0 Then

                Dim oStart As PointD = oMagnitudeTranslation(oMagnitudeList(t - 1))
                Dim oEnd As PointD = oMagnitudeTranslation(oMagnitudeList(t))
                oCenterSubLines.Add(New RenderControl.Primes.DrawLine(oStart.X, oStart.Y, oEnd.X, oEnd.Y, 0, DimensionColor, 0))

            End If

        Next


        For Each oItem As RenderControl.Primes.ADrawItems In oLeftEndSubLines
            oReturnDraw.Add(oItem)
        Next


        ' Text goes last, after the ticks and the visible pieces.
        oReturnDraw.Add(oDimensionText)

        ' Hidden pieces leave only through this argument; the returned array holds ticks, visible
        ' pieces and the text.
        HiddenDetails = oCenterSubLines.ToArray

        Return oReturnDraw.ToArray

    End Function


#End Region

#Region "  OnFunctions  "

    ''' <summary>
    ''' Single raising point for PropertyChanged; derived classes can override it to react to every
    ''' property change.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

End Class
