' Builds a parametric element from a DXF drawing by sorting its layers on name markers into named
' connector points, named extender points, virtual length reference points, extra detail lines and
' the main outline components. After parsing, it derives length, thickness, three reference lines
' and four corner points from the recalculated extents. Rotate, Translate and both flips apply one
' transform to the components, extra details, named points, corners and reference lines, then
' recalculate properties, so all geometry stays aligned. A caller-owned cache keyed by file path
' lets later loads copy an earlier result through CopyFromExisting instead of reparsing.
Imports System.Drawing
Imports ZALDETIA.Controls.RenderControl.Primes
Imports ZALDETIA.Controls.RenderControl
Public Class ELMParametric
    Inherits AELMParametric

#Region "Properties"
    ''' <summary>
    ''' Named connection points keyed by the layer-name text after the marker; ordinary and base
    ''' connection layers both land here.
    ''' </summary>
    Private oConnectorPoints As New Dictionary(Of String, PointD)
    ''' <summary>
    ''' Named extension points, filled from "#Extension Point# " layers and transformed with the
    ''' rest of the geometry but not returned by GetAllConnectionPoints.
    ''' </summary>
    Private oExtenderPoints As New Dictionary(Of String, PointD)
    ''' <summary>
    ''' Line components from "#Extra Detail# " layers, kept apart from Components but rotated,
    ''' translated and flipped with them.
    ''' </summary>
    Private oExtraDetails As New List(Of IComponent)
    ''' <summary>
    ''' Set only after a DXF has been parsed, or copied by CopyFromExisting; stays empty for an
    ''' instance built with the default constructor.
    ''' </summary>
    Private sSourceFilePath As String = ""

    ''' <summary>
    ''' Corner points are set by LoadDXF from the extents, with the "Bottom" pair at StartY and the
    ''' "Top" pair at StartY + Height.
    ''' </summary>
    Private oBottomLeftPoint As New PointD
    Private oTopLeftPoint As New PointD
    Private oTopRightPoint As New PointD
    Private oBottomRightPoint As New PointD

    Public ReadOnly Property SourceFilePath As String
        Get
            Return sSourceFilePath
        End Get
    End Property

    ''' <summary>
    ''' The setter replaces the whole dictionary and raises change notification; adding or replacing
    ''' entries inside it, as the load and transform methods do, raises none.
    ''' </summary>
    Public Property ConnectorPoints As Dictionary(Of String, PointD)
        Get
            Return oConnectorPoints
        End Get
        Set(value As Dictionary(Of String, PointD))
            oConnectorPoints = value
            OnPropertyChanged("ConnectorPoints")
        End Set
    End Property

    Public Property ExtenderPoints As Dictionary(Of String, PointD)
        Get
            Return oExtenderPoints
        End Get
        Set(value As Dictionary(Of String, PointD))
            oExtenderPoints = value
            OnPropertyChanged("ExtenderPoints")
        End Set
    End Property

    Public Property ExtraDetails As List(Of IComponent)
        Get
            Return oExtraDetails
        End Get
        Set(value As List(Of IComponent))
            oExtraDetails = value
            OnPropertyChanged("ExtraDetails")
        End Set
    End Property

    ''' <summary>
    ''' Each corner setter raises its own notification, so every transform raises four corner
    ''' notifications.
    ''' </summary>
    Public Property BottomLeftPoint As PointD
        Get
            Return oBottomLeftPoint
        End Get
        Set(value As PointD)
            oBottomLeftPoint = value
            OnPropertyChanged("BottomLeftPoint")
        End Set
    End Property

    Public Property TopLeftPoint As PointD
        Get
            Return oTopLeftPoint
        End Get
        Set(value As PointD)
            oTopLeftPoint = value
            OnPropertyChanged("TopLeftPoint")
        End Set
    End Property

    Public Property TopRightPoint As PointD
        Get
            Return oTopRightPoint
        End Get
        Set(value As PointD)
            oTopRightPoint = value
            OnPropertyChanged("TopRightPoint")
        End Set
    End Property

    Public Property BottomRightPoint As PointD
        Get
            Return oBottomRightPoint
        End Get
        Set(value As PointD)
            oBottomRightPoint = value
            OnPropertyChanged("BottomRightPoint")
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Fills this instance's own collections from the source rather than sharing the source's
    ''' dictionaries and list.
    ''' </summary>
    Public Sub New(SourceELMParametric As ELMParametric)
        Me.New()
        CopyFromExisting(SourceELMParametric)

    End Sub

#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Without a cache the file is always parsed.
    ''' </summary>
    Public Sub LoadDXF(FilePath As String)
        LoadDXF(FilePath, Nothing)
    End Sub
    ''' <summary>
    ''' On a cache hit the instance is copied from the cached entry and parsing is skipped; the key
    ''' is the exact path string, so two spellings of one file are cached separately.
    ''' </summary>
    Public Sub LoadDXF(FilePath As String, PreviousLoadedCache As Dictionary(Of String, ELMParametric))

        Dim bLoadedFromCache As Boolean = False
        If Not IsNothing(PreviousLoadedCache) Then
            If PreviousLoadedCache.ContainsKey(FilePath) Then
                Me.CopyFromExisting(PreviousLoadedCache(FilePath))
                bLoadedFromCache = True
            End If
        End If

        If Not bLoadedFromCache Then
            Dim DXFSource As ArrayList = SharedLibrary.DrawingHelpers.LoadDXFToPrimeContainer(FilePath)

            Dim oVirtualRefPts As New List(Of PointD)

            For Each Container As PrimeContainer In DXFSource

                For Each Layer As LayerContainer In Container.oLayers

                    ' Markers are found with Contains but stripped with Remove(0, marker length),
                    ' so the key is the name after a leading marker; "#Connection Point# A1" gives
                    ' "A1". The point is the centre of the layer limits: X 10, Width 4, Y 20,
                    ' Height 6 gives (12, 23). Two layers reducing to one key make Dictionary.Add
                    ' throw ArgumentException.
                    If Layer.sLayerName.Contains("#Extension Point# ") Then
                        ExtenderPoints.Add(Layer.sLayerName.Remove(0, "#Extension Point# ".Length), New PointD(Layer.Limits.X + Layer.Limits.Width / 2, Layer.Limits.Y + Layer.Limits.Height / 2))
                    ElseIf Layer.sLayerName.Contains("#Connection Point# ") Then
                        ConnectorPoints.Add(Layer.sLayerName.Remove(0, "#Connection Point# ".Length), New PointD(Layer.Limits.X + Layer.Limits.Width / 2, Layer.Limits.Y + Layer.Limits.Height / 2))
                    ElseIf Layer.sLayerName.Contains("#Base Connection Point# ") Then
                        ConnectorPoints.Add(Layer.sLayerName.Remove(0, "#Base Connection Point# ".Length), New PointD(Layer.Limits.X + Layer.Limits.Width / 2, Layer.Limits.Y + Layer.Limits.Height / 2))
                    ElseIf Layer.sLayerName.Contains("#Virtual Length Line Reference Points#") Then
                        oVirtualRefPts.Add(New PointD(Layer.Limits.X + Layer.Limits.Width / 2, Layer.Limits.Y + Layer.Limits.Height / 2))
                    ElseIf Layer.sLayerName.Contains("#Extra Detail# ") Then
                        For Each PrimeItem As Object In Layer.oPrimes
                            ' Matching by type name keeps only primes whose runtime type is
                            ' exactly DrawLine; every other prime on the layer is ignored.
                            If PrimeItem.GetType().ToString() = GetType(DrawLine).ToString() Then
                                Dim oLine As New LineComponent(DirectCast(PrimeItem, DrawLine))
                                ExtraDetails.Add(oLine)
                            End If
                        Next
                    Else
                        For Each PrimeItem As Object In Layer.oPrimes
                            If PrimeItem.GetType().ToString() = GetType(DrawLine).ToString() Then
                                Dim oLine As New LineComponent(DirectCast(PrimeItem, DrawLine))
                                Me.Components.Add(oLine)
                            End If
                        Next
                    End If
                Next

            Next

            ' The code below reads Width, Height, StartX and StartY, so it must run after this
            ' recalculation.
            Me.SortComponentsClockwise()
            Me.RecalcuatePropertiesFromComponents()

            sSourceFilePath = FilePath

            ' Length runs along Y and thickness along X: extents of width 40 and height 200 give
            ' Length 200 and Thickness 40.
            Me.Length = Me.Height
            Me.Thickness = Me.Width

            ' With StartX 0, StartY 0, Width 40, Height 200, the length line runs (20,0) to
            ' (20,200) and the thickness line (0,100) to (40,100).
            LengthReferenceLine = New LineComponent(New PointD(StartX + Width / 2, StartY), New PointD(StartX + Width / 2, StartY + Height), False)
            ThicknessReferenceLine = New LineComponent(New PointD(StartX, StartY + Height / 2), New PointD(StartX + Width, StartY + Height / 2), False)

            ' Only exactly two virtual points define the line, ordered so the one with smaller Y
            ' comes first; zero, one or three points fall back to the length reference line.
            If oVirtualRefPts.Count = 2 Then
                Dim oTopPoint As PointD
                Dim oBottomPoint As PointD
                If oVirtualRefPts(0).Y < oVirtualRefPts(1).Y Then
                    oTopPoint = oVirtualRefPts(0)
                    oBottomPoint = oVirtualRefPts(1)
                Else
                    oTopPoint = oVirtualRefPts(1)
                    oBottomPoint = oVirtualRefPts(0)
                End If
                VirtualLengthReferenceLine = New LineComponent(oTopPoint, oBottomPoint, False)
            Else
                VirtualLengthReferenceLine = New LineComponent(New PointD(StartX + Width / 2, StartY), New PointD(StartX + Width / 2, StartY + Height), False)
            End If


            ' The corners follow the names only if Y grows upward, since the "Top" pair uses
            ' StartY + Height.
            BottomLeftPoint = New PointD(StartX, StartY)
            TopLeftPoint = New PointD(StartX, StartY + Height)
            TopRightPoint = New PointD(StartX + Width, StartY + Height)
            BottomRightPoint = New PointD(StartX + Width, StartY)

            ' A separate copy is stored so that later transforms of this instance, which replace
            ' entries in its own dictionaries, leave the cached entry's dictionaries unchanged.
            If Not IsNothing(PreviousLoadedCache) Then
                Dim oNewObject As New ELMParametric
                oNewObject.CopyFromExisting(Me)
                If PreviousLoadedCache.ContainsKey(Me.SourceFilePath) Then
                    PreviousLoadedCache(SourceFilePath) = oNewObject
                Else
                    PreviousLoadedCache.Add(SourceFilePath, oNewObject)
                End If
            End If
        End If


    End Sub

    Public Overrides Sub Rotate(PivotPoint As PointD, Radians As Double)

        ' A zero angle, as judged by AngleIsZero, leaves everything untouched, including
        ' RotationAngle.
        If Not SharedLibrary.MathHelpers.AngleIsZero(Radians, True) Then
            ' The pivot is converted once because PrimeHelper.Rotate works on single-precision
            ' PointF values; each named point and corner passes through PointF as well.
            Dim oPivotPoint As PointF = PivotPoint.GeneratePointF

            For Each oComponent As IComponent In Components
                oComponent.Rotate(PivotPoint, Radians)
            Next

            For Each oComponent As IComponent In Me.ExtraDetails
                oComponent.Rotate(PivotPoint, Radians)
            Next

            ' Entries are copied into a snapshot and the loop enumerates that, because entries of
            ' the live dictionary are replaced inside the loop and changing a dictionary while
            ' enumerating it can invalidate the enumerator.
            Dim oListOfConnectorPoints As New Dictionary(Of String, PointD)

            oListOfConnectorPoints.Clear()
            For Each oPt As KeyValuePair(Of String, PointD) In Me.ConnectorPoints
                oListOfConnectorPoints.Add(oPt.Key, oPt.Value)
            Next

            Dim oPoint As PointD
            Dim oPointF As PointF
            For Each oPt As KeyValuePair(Of String, PointD) In oListOfConnectorPoints
                oPoint = Me.ConnectorPoints(oPt.Key)
                oPointF = oPoint.GeneratePointF
                ' PrimeHelper.Rotate takes degrees, so radians are converted: Math.PI / 2 becomes
                ' 90.
                PrimeHelper.Rotate(oPointF, (Radians * (180 / Math.PI)), oPivotPoint)
                ConnectorPoints(oPt.Key) = New PointD(oPointF)
            Next

            oListOfConnectorPoints.Clear()
            For Each oPt As KeyValuePair(Of String, PointD) In Me.ExtenderPoints
                oListOfConnectorPoints.Add(oPt.Key, oPt.Value)
            Next

            For Each oPt As KeyValuePair(Of String, PointD) In oListOfConnectorPoints
                oPoint = Me.ExtenderPoints(oPt.Key)
                oPointF = oPoint.GeneratePointF
                PrimeHelper.Rotate(oPointF, (Radians * (180 / Math.PI)), oPivotPoint)
                ExtenderPoints(oPt.Key) = New PointD(oPointF)
            Next

            oPoint = Me.BottomLeftPoint
            oPointF = oPoint.GeneratePointF
            PrimeHelper.Rotate(oPointF, (Radians * (180 / Math.PI)), oPivotPoint)
            BottomLeftPoint = New PointD(oPointF)

            oPoint = Me.TopLeftPoint
            oPointF = oPoint.GeneratePointF
            PrimeHelper.Rotate(oPointF, (Radians * (180 / Math.PI)), oPivotPoint)
            TopLeftPoint = New PointD(oPointF)

            oPoint = Me.TopRightPoint
            oPointF = oPoint.GeneratePointF
            PrimeHelper.Rotate(oPointF, (Radians * (180 / Math.PI)), oPivotPoint)
            TopRightPoint = New PointD(oPointF)

            oPoint = Me.BottomRightPoint
            oPointF = oPoint.GeneratePointF
            PrimeHelper.Rotate(oPointF, (Radians * (180 / Math.PI)), oPivotPoint)
            BottomRightPoint = New PointD(oPointF)

            LengthReferenceLine.Rotate(PivotPoint, Radians)
            ThicknessReferenceLine.Rotate(PivotPoint, Radians)
            VirtualLengthReferenceLine.Rotate(PivotPoint, Radians)
            ' RotationAngle accumulates in radians; the flips and Translate leave it unchanged.
            RotationAngle += Radians

            ' Properties are recalculated last so the extents reflect the rotated components.
            RecalcuatePropertiesFromComponents()

        End If


    End Sub

    Public Overrides Sub Translate(ReferencePoint As PointD, DestinationPoint As PointD)

        ' Equal points mean a zero offset, so nothing is moved and no recalculation runs.
        If Not SharedLibrary.MathHelpers.PointsAreEqual(ReferencePoint, DestinationPoint) Then
            For Each oComponent As IComponent In Components
                oComponent.Translate(ReferencePoint, DestinationPoint)
            Next

            For Each oComponent As IComponent In Me.ExtraDetails
                oComponent.Translate(ReferencePoint, DestinationPoint)
            Next

            ' The offset is destination minus reference: reference (10,10) and destination (15,7)
            ' give (+5,-3), so a point at (2,2) moves to (7,-1).
            Dim dXTrans As Double = DestinationPoint.X - ReferencePoint.X
            Dim dYTrans As Double = DestinationPoint.Y - ReferencePoint.Y

            Dim oListOfConnectorPoints As New Dictionary(Of String, PointD)

            ' The same snapshot approach as Rotate lets entries be replaced while looping.
            oListOfConnectorPoints.Clear()
            For Each oPt As KeyValuePair(Of String, PointD) In Me.ConnectorPoints
                oListOfConnectorPoints.Add(oPt.Key, oPt.Value)
            Next

            For Each oPt As KeyValuePair(Of String, PointD) In oListOfConnectorPoints

                dXTrans = DestinationPoint.X - ReferencePoint.X
                dYTrans = DestinationPoint.Y - ReferencePoint.Y

                ConnectorPoints(oPt.Key) = New PointD(ConnectorPoints(oPt.Key).X + dXTrans, ConnectorPoints(oPt.Key).Y + dYTrans)
            Next

            oListOfConnectorPoints.Clear()
            For Each oPt As KeyValuePair(Of String, PointD) In Me.ExtenderPoints
                oListOfConnectorPoints.Add(oPt.Key, oPt.Value)
            Next

            For Each oPt As KeyValuePair(Of String, PointD) In oListOfConnectorPoints
                dXTrans = DestinationPoint.X - ReferencePoint.X
                dYTrans = DestinationPoint.Y - ReferencePoint.Y

                ExtenderPoints(oPt.Key) = New PointD(ExtenderPoints(oPt.Key).X + dXTrans, ExtenderPoints(oPt.Key).Y + dYTrans)
            Next

            dXTrans = DestinationPoint.X - ReferencePoint.X
            dYTrans = DestinationPoint.Y - ReferencePoint.Y

            ' Corners are shifted by the same offset as the named points, keeping them aligned
            ' with the components.
            BottomLeftPoint = New PointD(BottomLeftPoint.X + dXTrans, BottomLeftPoint.Y + dYTrans)
            TopLeftPoint = New PointD(TopLeftPoint.X + dXTrans, TopLeftPoint.Y + dYTrans)
            TopRightPoint = New PointD(TopRightPoint.X + dXTrans, TopRightPoint.Y + dYTrans)
            BottomRightPoint = New PointD(BottomRightPoint.X + dXTrans, BottomRightPoint.Y + dYTrans)


            LengthReferenceLine.Translate(ReferencePoint, DestinationPoint)
            ThicknessReferenceLine.Translate(ReferencePoint, DestinationPoint)
            VirtualLengthReferenceLine.Translate(ReferencePoint, DestinationPoint)

            RecalcuatePropertiesFromComponents()
        End If

    End Sub

    ''' <summary>
    ''' There is no guard here, so every call mirrors all geometry and recalculates.
    ''' </summary>
    Public Overrides Sub FlipVertically(ReferencePoint As PointD)

        For Each oComponent As IComponent In Components
            oComponent.FlipVertically(ReferencePoint)
        Next

        For Each oComponent As IComponent In Me.ExtraDetails
            oComponent.FlipVertically(ReferencePoint)
        Next

        Dim oListOfConnectorPoints As New Dictionary(Of String, PointD)

        oListOfConnectorPoints.Clear()
        For Each oPt As KeyValuePair(Of String, PointD) In Me.ConnectorPoints
            oListOfConnectorPoints.Add(oPt.Key, oPt.Value)
        Next

        For Each oPt As KeyValuePair(Of String, PointD) In oListOfConnectorPoints
            ' Mirrors Y across the horizontal line through ReferencePoint: y' = y + 2·(ref.Y − y)
            ' = 2·ref.Y − y, so with ref.Y 50 a point at y 20 goes to 80; X is kept.
            ConnectorPoints(oPt.Key) = New PointD(oPt.Value.X, oPt.Value.Y + ((ReferencePoint.Y - oPt.Value.Y) * 2))
        Next

        oListOfConnectorPoints.Clear()
        For Each oPt As KeyValuePair(Of String, PointD) In Me.ExtenderPoints
            oListOfConnectorPoints.Add(oPt.Key, oPt.Value)
        Next

        For Each oPt As KeyValuePair(Of String, PointD) In oListOfConnectorPoints
            ExtenderPoints(oPt.Key) = New PointD(oPt.Value.X, oPt.Value.Y + ((ReferencePoint.Y - oPt.Value.Y) * 2))
        Next

        ' Corners keep their names when mirrored, so after a vertical flip BottomLeftPoint can lie
        ' above TopLeftPoint.
        BottomLeftPoint = New PointD(BottomLeftPoint.X, BottomLeftPoint.Y + ((ReferencePoint.Y - BottomLeftPoint.Y) * 2))
        TopLeftPoint = New PointD(TopLeftPoint.X, TopLeftPoint.Y + ((ReferencePoint.Y - TopLeftPoint.Y) * 2))
        TopRightPoint = New PointD(TopRightPoint.X, TopRightPoint.Y + ((ReferencePoint.Y - TopRightPoint.Y) * 2))
        BottomRightPoint = New PointD(BottomRightPoint.X, BottomRightPoint.Y + ((ReferencePoint.Y - BottomRightPoint.Y) * 2))

        LengthReferenceLine.FlipVertically(ReferencePoint)
        ThicknessReferenceLine.FlipVertically(ReferencePoint)
        VirtualLengthReferenceLine.FlipVertically(ReferencePoint)

        RecalcuatePropertiesFromComponents()

    End Sub
    ''' <summary>
    ''' Mirrors every piece of geometry across the vertical line through ReferencePoint, then
    ''' recalculates properties.
    ''' </summary>
    Public Overrides Sub FlipHorizontally(ReferencePoint As PointD)

        For Each oComponent As IComponent In Components
            oComponent.FlipHorizontally(ReferencePoint)
        Next
        For Each oComponent As IComponent In Me.ExtraDetails
            oComponent.FlipHorizontally(ReferencePoint)
        Next

        Dim oListOfConnectorPoints As New Dictionary(Of String, PointD)

        oListOfConnectorPoints.Clear()
        For Each oPt As KeyValuePair(Of String, PointD) In Me.ConnectorPoints
            oListOfConnectorPoints.Add(oPt.Key, oPt.Value)
        Next

        For Each oPt As KeyValuePair(Of String, PointD) In oListOfConnectorPoints
            ' x' = 2·ref.X − x, so with ref.X 30 a point at x 10 goes to 50; Y is kept.
            ConnectorPoints(oPt.Key) = New PointD(oPt.Value.X + ((ReferencePoint.X - oPt.Value.X) * 2), oPt.Value.Y)
        Next

        oListOfConnectorPoints.Clear()
        For Each oPt As KeyValuePair(Of String, PointD) In Me.ExtenderPoints
            oListOfConnectorPoints.Add(oPt.Key, oPt.Value)
        Next

        For Each oPt As KeyValuePair(Of String, PointD) In oListOfConnectorPoints
            ExtenderPoints(oPt.Key) = New PointD(oPt.Value.X + ((ReferencePoint.X - oPt.Value.X) * 2), oPt.Value.Y)
        Next

        ' Corners keep their names when mirrored, so after a horizontal flip BottomLeftPoint can
        ' lie to the right of BottomRightPoint.
        BottomLeftPoint = New PointD(BottomLeftPoint.X + ((ReferencePoint.X - BottomLeftPoint.X) * 2), BottomLeftPoint.Y)
        TopLeftPoint = New PointD(TopLeftPoint.X + ((ReferencePoint.X - TopLeftPoint.X) * 2), TopLeftPoint.Y)
        TopRightPoint = New PointD(TopRightPoint.X + ((ReferencePoint.X - TopRightPoint.X) * 2), TopRightPoint.Y)
        BottomRightPoint = New PointD(BottomRightPoint.X + ((ReferencePoint.X - BottomRightPoint.X) * 2), BottomRightPoint.Y)

        LengthReferenceLine.FlipHorizontally(ReferencePoint)
        ThicknessReferenceLine.FlipHorizontally(ReferencePoint)
        VirtualLengthReferenceLine.FlipHorizontally(ReferencePoint)

        RecalcuatePropertiesFromComponents()
    End Sub

    ''' <summary>
    ''' Reports this element as the Standard parametric type.
    ''' </summary>
    Public Overrides ReadOnly Property ELMType As ELMParametricTypes
        Get
            Return ELMParametricTypes.Standard
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list on each call, so changes to the list do not reach ConnectorPoints; it
    ''' holds ordinary and base connection points in dictionary order and excludes extender points.
    ''' </summary>
    Public Overrides Function GetAllConnectionPoints() As List(Of KeyValuePair(Of String, PointD))
        Dim RetList As New List(Of KeyValuePair(Of String, PointD))

        For Each ConnectorPoint As KeyValuePair(Of String, PointD) In ConnectorPoints

            RetList.Add(ConnectorPoint)

        Next

        Return RetList


    End Function

    ''' <summary>
    ''' Every connector point is returned here, the same set as GetAllConnectionPoints, copied into
    ''' a further new list.
    ''' </summary>
    Public Overrides Function GetAllUnusedConnectionPoints() As List(Of KeyValuePair(Of String, PointD))

        Dim RetList As New List(Of KeyValuePair(Of String, PointD))

        RetList.AddRange(GetAllConnectionPoints)

        Return RetList

    End Function

    ''' <summary>
    ''' The base copy runs first; then each collection is cleared and refilled in place, so this
    ''' instance keeps its own dictionary and list objects and raises no collection-property
    ''' notification.
    ''' </summary>
    Public Sub CopyFromExisting(SourceObject As ELMParametric)

        MyBase.CopyFromExisting(SourceObject)

        ConnectorPoints.Clear()
        For Each objPt As KeyValuePair(Of String, PointD) In SourceObject.ConnectorPoints
            ConnectorPoints.Add(objPt.Key, objPt.Value)
        Next

        ExtenderPoints.Clear()
        For Each objPt As KeyValuePair(Of String, PointD) In SourceObject.ExtenderPoints
            ExtenderPoints.Add(objPt.Key, objPt.Value)
        Next

        ExtraDetails.Clear()
        For Each oComp As IComponent In SourceObject.ExtraDetails
            ' Each extra detail is rebuilt as a new LineComponent from the source component rather
            ' than added as the same reference.
            ExtraDetails.Add(New LineComponent(oComp))
        Next

        ' The path is copied so a copy taken from the cache still reports the file it was loaded
        ' from.
        sSourceFilePath = SourceObject.SourceFilePath

        BottomLeftPoint = SourceObject.BottomLeftPoint
        TopLeftPoint = SourceObject.TopLeftPoint
        TopRightPoint = SourceObject.TopRightPoint
        BottomRightPoint = SourceObject.BottomRightPoint
    End Sub

#End Region

End Class
