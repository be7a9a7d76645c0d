Imports System.Drawing.Drawing2D
Imports WeltaRia
Imports WeltaRia.RenderPath
Imports TormeVex
Imports ZALDETIA.BaseInterface
Imports ZALDETIA.ComponentLibrary
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.ComponentInterface
Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    Private _PatternInitializeRunning As Boolean = False

    Private Class CornerUnitOverallDimensionLineDetailsCustom
        ''' <summary>
        ''' With these seeds, the first Merge takes the source's Side1StartX and Side2EndX outright,
        ''' since any value is below MaxValue and above MinValue. Widths are added, so merging the
        ''' same details twice counts them twice.
        ''' </summary>
        Public Side1StartX As Single = Single.MaxValue
        Public Side2EndX As Single = Single.MinValue
        Public Side1Width As Single = 0
        Public Side2Width As Single = 0

        ''' <summary>
        ''' Merges the details of given object to this object. 
        ''' </summary>
        ''' <param name="SourceDetails">Object from which information is to be merged into this object.</param>
        ''' <remarks></remarks>
        Public Sub Merge(ByVal SourceDetails As CornerUnitOverallDimensionLineDetailsCustom)
            Me.Side1StartX = Math.Min(Me.Side1StartX, SourceDetails.Side1StartX)
            Me.Side1Width += SourceDetails.Side1Width
            Me.Side2EndX = Math.Max(Me.Side2EndX, SourceDetails.Side2EndX)
            Me.Side2Width += SourceDetails.Side2Width
        End Sub
    End Class

    'Used to hold extra Window segment related data.
    Private Class CompSegmentWithOffset
        'Offset of the window segment.
        Public OffsetSegment As CompSegment
        Private _OriginalSegments As List(Of CompSegmentWithOffset)
        'Offset value of the window.
        Public OffSet As Single
        ''' <summary>
        ''' Single.MinValue marks a horn value as not set. The properties read it as 0 for offsets
        ''' and as OffSet for thicknesses. Assigning Single.MinValue itself therefore reads back as
        ''' unset.
        ''' </summary>
        Private _LeftHornOffset As Single = Single.MinValue
        Private _RightHornOffset As Single = Single.MinValue
        Private _LeftHornThickness As Single = Single.MinValue
        Private _RightHornThickness As Single = Single.MinValue

        'Window from which this segment was taken.
        Public SourceWindow As ParadigmPlus.AWindow
        'Tag that shows if this segment is to be ignored when calculating adjacent matching offsets.
        Public ExcludeFromMatchingOffset As Boolean

        ''' <summary>
        ''' Location where this segment is to be inserted relative to a user specified segment.
        ''' </summary>
        ''' <remarks></remarks>
        Public InsertLocation As eInsertLocation

        ''' <summary>
        ''' User specified segment relative to which the segment is to be inserted. This field should be populated 
        ''' only if Insert Location is NOT ZERO. 
        ''' </summary>
        ''' <remarks></remarks>
        Public InsertKey As CompSegment

        ''' <summary>
        ''' Flag tha indicates if the offset computed is negative.
        ''' </summary>
        ''' <remarks></remarks>
        Public HasNegativeOffset As Boolean

        ''' <summary>
        ''' Original segments before negative adjustments are made. Populated only if this segment has a negative adjustment.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property OriginalSegments() As List(Of CompSegmentWithOffset)
            Get
                ' The list is created on first read, so this never returns Nothing. Assigning
                ' Nothing only makes the next read start a new empty list.
                If _OriginalSegments Is Nothing Then
                    _OriginalSegments = New List(Of CompSegmentWithOffset)
                End If
                Return _OriginalSegments
            End Get
            Set(ByVal value As List(Of CompSegmentWithOffset))
                _OriginalSegments = value
            End Set
        End Property

        ''' <summary>
        ''' First horn offset. If not set yet then 0.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LeftHornOffset() As Single
            Get
                If _LeftHornOffset = Single.MinValue Then Return 0
                Return _LeftHornOffset
            End Get
            Set(ByVal value As Single)
                _LeftHornOffset = value
            End Set
        End Property

        ''' <summary>
        ''' Second horn offset. If not set yet then 0.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RightHornOffset() As Single
            Get
                If _RightHornOffset = Single.MinValue Then Return 0
                Return _RightHornOffset
            End Get
            Set(ByVal value As Single)
                _RightHornOffset = value
            End Set
        End Property


        ''' <summary>
        ''' First horn thickness. If not set yet then offset value is returned.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LeftHornThickness() As Single
            Get
                ' The fallback is evaluated on each read, so an unset thickness follows later
                ' changes to OffSet.
                If _LeftHornThickness = Single.MinValue Then Return OffSet
                Return _LeftHornThickness
            End Get
            Set(ByVal value As Single)
                _LeftHornThickness = value
            End Set
        End Property

        ''' <summary>
        ''' Second horn thickness. If not set yet then offset value is returned.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RightHornThickness() As Single
            Get
                If _RightHornThickness = Single.MinValue Then Return OffSet
                Return _RightHornThickness
            End Get
            Set(ByVal value As Single)
                _RightHornThickness = value
            End Set
        End Property


        ''' <summary>
        ''' Initializes a new instance of CompSegmentWithOffset class
        ''' </summary>
        ''' <param name="sourceWin">Source window from which this compsegment is taken.</param>
        ''' <param name="segment">Compsegment</param>
        ''' <param name="offsetValue">Offset value of window segment</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal sourceWin As ParadigmPlus.AWindow, ByVal segment As CompSegment, ByVal offsetValue As Single)
            SourceWindow = sourceWin
            OffsetSegment = segment
            'only populate if CompSegment has an EndPoint
            If Not segment.EndPoint Is Nothing Then
                ' New point objects are built from the same X and Y, so later edits through these
                ' points don't alter the point objects the segment held before.
                OffsetSegment.EndPoint = New Point(segment.EndPoint.X, segment.EndPoint.Y)
            End If

            If Not segment.StartPoint Is Nothing Then
                OffsetSegment.StartPoint = New Point(segment.StartPoint.X, segment.StartPoint.Y)
            End If

            OffSet = offsetValue
        End Sub

        ''' <summary>
        ''' Creates a copy of this object
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Copy() As CompSegmentWithOffset
            Dim oCopy As CompSegmentWithOffset = New CompSegmentWithOffset(Me.SourceWindow, Me.OffsetSegment, Me.OffSet)
            oCopy.ExcludeFromMatchingOffset = Me.ExcludeFromMatchingOffset
            oCopy.InsertKey = Me.InsertKey
            oCopy.InsertLocation = Me.InsertLocation
            ' The copy has its own list, but its entries are the same objects as this one's.
            oCopy.OriginalSegments.AddRange(Me.OriginalSegments)
            Return oCopy
        End Function
    End Class

    ''' <summary>
    ''' Specifies the location where this element is to be placed relative to given keyElement/compsegment used in legacy OverallDimensioning implementation.
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum eInsertLocation
        NA = 0
        BeforeElement = 5
        AfterElement = 10
    End Enum

    ''' <summary>
    ''' Calculates length of given components offset 
    ''' </summary>
    ''' <param name="CompSegList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalcCompLengths(ByVal CompSegList As List(Of CompSegmentWithOffset)) As List(Of CompSegmentWithOffset)
        ' Works on the segments as one closed outline in three passes. First come the joint angles
        ' between neighbours, then the joint points, arc angles and lengths, then the orientation
        ' of near-vertical lines tagged horizontal.
        Dim i As Integer
        Dim oSegList(1) As LineSegment
        Dim dblPHypotenuse As Double
        Dim dblISHypotenuse As Double
        Dim dblOSHypotenuse As Double
        Dim dblAngle As Double
        Dim oTmpSegment As CompSegment
        Dim oTmpRadSeg(1) As RadiusSegment
        Dim oTmpPoint As Point
        Dim snlbtop As Single
        Dim snlbLeft As Single
        Dim snlbBottom As Single
        Dim snlbRight As Single
        Dim dblSorceLineAngle As Double
        Dim iSecondIndex As Integer
        Dim snCompLbtop As Single
        Dim snCompLbLeft As Single
        Dim snCompLbBottom As Single
        Dim snCComplbRight As Single
        Dim CompSeg As CompSegment
        Dim CompSeg1 As CompSegment
        Dim dblDCDist As Double
        Dim dblCurCompAngle As Double
        Dim dblSegmentAngle As Double

        Dim sweepangle As Double
        Dim tLoopCnt As Integer
        ' This is a new list, but it holds the same CompSegmentWithOffset objects, so every change
        ' below also shows in the caller's CompSegList entries.
        Dim CompSegListNew As New List(Of CompSegmentWithOffset)


        'In this loop, we check whether a window lies between two columns or walls. Then, the coordinates
        'of that window are being changed. The application was giving an error because, at some point, the 
        'start and end points of tOffsetSegment.LineSeg and SourceCompSeg.Segment were same, and this thing
        'gave an indescrepency problem. At other places, the start and end points were not sufficient
        'to identify the common angle. Hance, the solution is to add one more point.
        'The rest of the thing continues as before.
        For tLoopCnt = 0 To CompSegList.Count - 1 'Spoolup the subwindow's compsegment
            CompSegListNew.Add(CompSegList.Item(tLoopCnt))
        Next

        For i = 0 To CompSegListNew.Count - 1
            'Use the offset which has rounded value of the original offset. Idea here is that all the segments must have the same angle even though they have different offset.
            CompSegListNew(i).OffsetSegment.StartCutAngle = -1
            CompSegListNew(i).OffsetSegment.EndCutAngle = -1

            'Get the angle for each segment
            If CompSegListNew(i).OffsetSegment.Seg.SegmentType = ParadigmPlus.SegmentTypes.stLine Then
                CompSegListNew(i).OffsetSegment.LineSeg = CompSegListNew(i).OffsetSegment.Seg
            Else
                CompSegListNew(i).OffsetSegment.RadSeg = CompSegListNew(i).OffsetSegment.Seg
                CompSegListNew(i).OffsetSegment.OSRadius = CompSegListNew(i).OffsetSegment.RadSeg.Radius
                CompSegListNew(i).OffsetSegment.ISRadius = CompSegListNew(i).OffsetSegment.RadSeg.Radius
            End If


            ' The list is a closed loop, so the first segment pairs with the last. A single
            ' segment pairs with itself. An empty list skips every loop and returns an empty list.
            If i = 0 Then
                iSecondIndex = CompSegListNew.Count - 1
            Else
                iSecondIndex = i - 1
            End If

            CompSeg = CompSegListNew(iSecondIndex).OffsetSegment
            If CompSegListNew(i).OffsetSegment.Seg.SegmentType = SegmentTypes.stLine And CompSeg.Seg.SegmentType = SegmentTypes.stLine Then
                oSegList(0) = CompSeg.Seg
                oSegList(1) = CompSegListNew(i).OffsetSegment.LineSeg


                'Get the angle of two line segments
                'Dist from corner point to offset line
                dblPHypotenuse = Math.Sqrt((oSegList(0).StartX - oSegList(0).EndX) ^ 2 + (oSegList(0).StartY - oSegList(0).EndY) ^ 2)
                dblISHypotenuse = Math.Sqrt((oSegList(1).StartX - oSegList(1).EndX) ^ 2 + (oSegList(1).StartY - oSegList(1).EndY) ^ 2)
                dblOSHypotenuse = Math.Sqrt((oSegList(0).StartX - oSegList(1).EndX) ^ 2 + (oSegList(0).StartY - oSegList(1).EndY) ^ 2)
                ' Law of cosines on the triangle formed by the previous segment, this segment and
                ' the line from the previous start to this end. This assumes the previous segment
                ' ends where this one starts, and gives the angle at that shared corner. Example:
                ' (0,0)-(10,0) then (10,0)-(10,10) give sides 10, 10 and 14.14, so the ratio is
                ' (100 + 100 - 200) / 200 = 0 and the angle is π/2. A zero-length segment makes
                ' the divisor zero and the angle NaN. A straight joint whose ratio rounds just
                ' outside -1..1 also gives NaN.
                dblAngle = Math.Acos((dblPHypotenuse ^ 2 + dblISHypotenuse ^ 2 - dblOSHypotenuse ^ 2) / (2 * dblPHypotenuse * dblISHypotenuse))

                ' Both ends of one joint get the same angle: the current segment's start and the
                ' previous segment's end.
                CompSegListNew(i).OffsetSegment.JoineryStartAngle = dblAngle
                CompSegListNew(iSecondIndex).OffsetSegment.JoineryEndAngle = dblAngle
            ElseIf CompSegListNew(i).OffsetSegment.Seg.SegmentType = SegmentTypes.stLine Or CompSeg.Seg.SegmentType = SegmentTypes.stLine Then
                If CompSegListNew(i).OffsetSegment.Seg.SegmentType = SegmentTypes.stRadius Then
                    oTmpRadSeg(0) = CompSegListNew(i).OffsetSegment.Seg
                    oSegList(0) = CompSeg.Seg
                Else
                    oTmpRadSeg(0) = CompSeg.Seg
                    oSegList(0) = CompSegListNew(i).OffsetSegment.Seg
                End If

                'Get the angle of two line segments
                'Dist from corner point to  line
                dblPHypotenuse = Math.Sqrt((oSegList(0).StartX - oSegList(0).EndX) ^ 2 + (oSegList(0).StartY - oSegList(0).EndY) ^ 2)
                If CompSegListNew(i).OffsetSegment.Seg.SegmentType = SegmentTypes.stRadius Then 'The odd segment list is the line in case of radius segment
                    dblISHypotenuse = Math.Sqrt((oTmpRadSeg(0).CenterX - oSegList(0).EndX) ^ 2 + (oTmpRadSeg(0).CenterY - oSegList(0).EndY) ^ 2)
                    dblOSHypotenuse = Math.Sqrt((oTmpRadSeg(0).CenterX - oSegList(0).StartX) ^ 2 + (oTmpRadSeg(0).CenterY - oSegList(0).StartY) ^ 2)
                    ' This is the angle at the line's end between the line and the radius to the
                    ' arc centre. The arc's tangent at the joint is square to that radius, so the
                    ' joint angle is a right angle plus or minus this value. The sign depends on
                    ' which side of π/2 the centre-to-end direction falls.
                    dblAngle = Math.Acos((dblPHypotenuse ^ 2 + dblISHypotenuse ^ 2 - dblOSHypotenuse ^ 2) / (2 * dblPHypotenuse * dblISHypotenuse))
                    dblSorceLineAngle = SharedLibrary.DrawingHelpers.GetAngle(oTmpRadSeg(0).CenterX, oTmpRadSeg(0).CenterY, oSegList(0).EndX, oSegList(0).EndY)
                    If dblSorceLineAngle > Math.PI / 2 Then
                        dblAngle = Math.PI / 2 + dblAngle
                    Else
                        dblAngle = Math.PI / 2 - dblAngle
                    End If
                Else
                    ' Here the line follows the arc, so the joint is at the line's start. The
                    ' triangle uses the start point instead of the end, and the plus and minus
                    ' cases are swapped.
                    dblISHypotenuse = Math.Sqrt((oTmpRadSeg(0).CenterX - oSegList(0).StartX) ^ 2 + (oTmpRadSeg(0).CenterY - oSegList(0).StartY) ^ 2)
                    dblOSHypotenuse = Math.Sqrt((oTmpRadSeg(0).CenterX - oSegList(0).EndX) ^ 2 + (oTmpRadSeg(0).CenterY - oSegList(0).EndY) ^ 2)
                    dblAngle = Math.Acos((dblPHypotenuse ^ 2 + dblISHypotenuse ^ 2 - dblOSHypotenuse ^ 2) / (2 * dblPHypotenuse * dblISHypotenuse))
                    dblSorceLineAngle = SharedLibrary.DrawingHelpers.GetAngle(oTmpRadSeg(0).CenterX, oTmpRadSeg(0).CenterY, oSegList(0).StartX, oSegList(0).StartY)
                    If dblSorceLineAngle > Math.PI / 2 Then
                        dblAngle = Math.PI / 2 - dblAngle
                    Else
                        dblAngle = Math.PI / 2 + dblAngle
                    End If
                End If

                CompSegListNew(i).OffsetSegment.JoineryStartAngle = dblAngle
                CompSegListNew(iSecondIndex).OffsetSegment.JoineryEndAngle = dblAngle
            End If
        Next

        'Now the angles are established for each segment, get the intersecting point of two line segments
        For i = 0 To CompSegListNew.Count - 1
            oTmpSegment = CompSegListNew(i).OffsetSegment

            'Get the ending point of the segment
            If i = 0 Then
                CompSeg1 = CompSegListNew(CompSegListNew.Count - 1).OffsetSegment
            Else
                CompSeg1 = CompSegListNew(i - 1).OffsetSegment
            End If

            oTmpPoint = SharedLibrary.CalcComLengthHelpers.GetConnectionLoc(CompSeg1, oTmpSegment, 0.0F, 0.0F)

            oTmpSegment.StartPoint = oTmpPoint

            'Get the radiusstart angle
            If oTmpSegment.Seg.SegmentType = SegmentTypes.stRadius Then
                dblAngle = SharedLibrary.DrawingHelpers.GetAngle(oTmpSegment.RadSeg.CenterX, oTmpSegment.RadSeg.CenterY, oTmpPoint.X, oTmpPoint.Y)

                ' The angle at the start point goes into RadiusEndAngle, and the angle at the end
                ' point goes into RadiusStartAngle below. GetSweepAngle receives them in that
                ' pairing.
                oTmpSegment.RadiusEndAngle = dblAngle
            End If

            'Get the intersectionpoint
            If i = CompSegListNew.Count - 1 Then
                CompSeg1 = CompSegListNew(0).OffsetSegment
            Else
                CompSeg1 = CompSegListNew(i + 1).OffsetSegment
            End If

            oTmpPoint = SharedLibrary.CalcComLengthHelpers.GetConnectionLoc(oTmpSegment, CompSeg1, 0.0F, 0.0F)
            oTmpSegment.EndPoint = oTmpPoint

            'Get the radiusendAngle
            If oTmpSegment.Seg.SegmentType = SegmentTypes.stRadius Then
                dblAngle = SharedLibrary.DrawingHelpers.GetAngle(oTmpSegment.RadSeg.CenterX, oTmpSegment.RadSeg.CenterY, oTmpPoint.X, oTmpPoint.Y)

                'If for a radius Start end angle same then make it as a full round
                If (dblAngle - Math.PI) > 0.0001 Then
                    If Math.Abs(oTmpSegment.StartPoint.Y - oTmpSegment.EndPoint.Y) > 0.0001 _
                        OrElse CompSegList.Item(i).SourceWindow.Shape = WindowTypes.oBowWindow Then
                        dblAngle = dblAngle - 2 * Math.PI
                    End If
                End If

                oTmpSegment.RadiusStartAngle = dblAngle
                oTmpSegment.RadiusSweepAngle = SharedLibrary.CalcComLengthHelpers.GetSweepAngle(oTmpSegment.RadSeg.EndAngle, oTmpSegment.RadiusStartAngle, oTmpSegment.RadiusEndAngle)
            End If

            If oTmpSegment.Seg.SegmentType = SegmentTypes.stLine Then
                dblCurCompAngle = SharedLibrary.DrawingHelpers.GetAngle(oTmpSegment.LineSeg)
                dblDCDist = Math.Sqrt((oTmpSegment.EndPoint.X - oTmpSegment.StartPoint.X) ^ 2 + (oTmpSegment.EndPoint.Y - oTmpSegment.StartPoint.Y) ^ 2)
                dblSegmentAngle = Math.Abs(SharedLibrary.DrawingHelpers.GetAngle(oTmpSegment.StartPoint.X, oTmpSegment.StartPoint.Y, oTmpSegment.EndPoint.X, oTmpSegment.EndPoint.Y) - dblCurCompAngle)
                ' Length is the joint-to-joint distance projected on the line's own direction, so
                ' it turns negative when the joints run against the line. Example: joints 10 apart
                ' along the line give 10; reversed, the angle difference is π and the result is
                ' -10.
                oTmpSegment.CompLength = dblDCDist * Math.Cos(dblSegmentAngle)
            Else
                'Get the length of the arc
                sweepangle = oTmpSegment.RadiusSweepAngle
                'If the variable sweepangle is positive, it means the radiusendangle < radiusstart angle. so
                'what we do is instead of adding we will reduce. Just to work, whichever cases we will work in our specified cases.
                If oTmpSegment.RadSeg.EndAngle < 0 And sweepangle < 0 Or oTmpSegment.RadSeg.EndAngle >= 0 And sweepangle >= 0 Then
                    oTmpSegment.CompLength = Math.Abs(oTmpSegment.OSRadius * sweepangle)
                Else
                    oTmpSegment.CompLength = 0 - Math.Abs(oTmpSegment.OSRadius * sweepangle)
                End If

                'Get the smallest rect boxing the arc
                oTmpSegment.RadiusBox = GetArcWidthHeight(oTmpSegment.RadSeg.CenterX, oTmpSegment.RadSeg.CenterY, oTmpSegment.OSRadius, oTmpSegment.RadiusStartAngle, oTmpSegment.RadiusSweepAngle)
            End If
            CompSegListNew(i).OffsetSegment = oTmpSegment
        Next

        'Compile end points of the segment. Use the end points to get the bounding box
        For i = 0 To CompSegListNew.Count - 1
            'Fix orientation
            If CompSegListNew(i).OffsetSegment.Seg.SegmentType = ParadigmPlus.SegmentTypes.stLine _
            AndAlso CompSegListNew(i).OffsetSegment.Orientation = Orientation.Horz _
            AndAlso (CompSegListNew(i).OffsetSegment.LineSeg.StartX + 0.03125F > CompSegListNew(i).OffsetSegment.LineSeg.EndX _
            And CompSegListNew(i).OffsetSegment.LineSeg.StartX - 0.03125F < CompSegListNew(i).OffsetSegment.LineSeg.EndX) Then

                If CompSegListNew(i).OffsetSegment.LineSeg.StartY < CompSegListNew(i).OffsetSegment.LineSeg.EndY Then
                    CompSegListNew(i).OffsetSegment.Orientation = Orientation.Left 'whichever case
                Else
                    CompSegListNew(i).OffsetSegment.Orientation = Orientation.Right 'whichever case
                End If
            End If
        Next


        For i = 0 To CompSegListNew.Count - 1
            If CompSegListNew(i).OffsetSegment.OSRadius > 0 Then
                snCompLbLeft = CompSegListNew(i).OffsetSegment.RadiusBox.StartPoint.X
                snCComplbRight = CompSegListNew(i).OffsetSegment.RadiusBox.EndPoint.X
                snCompLbBottom = CompSegListNew(i).OffsetSegment.RadiusBox.StartPoint.Y
                snCompLbtop = CompSegListNew(i).OffsetSegment.RadiusBox.EndPoint.Y
            Else
                snCompLbLeft = CompSegListNew(i).OffsetSegment.StartPoint.X
                snCComplbRight = CompSegListNew(i).OffsetSegment.EndPoint.X
                snCompLbBottom = CompSegListNew(i).OffsetSegment.StartPoint.Y
                snCompLbtop = CompSegListNew(i).OffsetSegment.EndPoint.Y
            End If

            If i = 0 Then
                snlbLeft = snCompLbLeft
                snlbBottom = snCompLbBottom
                snlbRight = snCComplbRight
                snlbtop = snCompLbtop
            End If

            'Get the window boxing rect
            If snlbLeft > snCompLbLeft Then snlbLeft = snCompLbLeft
            If snlbLeft > snCComplbRight Then snlbLeft = snCComplbRight


            If snlbtop < snCompLbBottom Then snlbtop = snCompLbBottom
            If snlbtop < snCompLbtop Then snlbtop = snCompLbtop

            If snlbRight < snCompLbLeft Then snlbRight = snCompLbLeft
            If snlbRight < snCComplbRight Then snlbRight = snCComplbRight

            If snlbBottom > snCompLbBottom Then snlbBottom = snCompLbBottom
            If snlbBottom > snCompLbtop Then snlbBottom = snCompLbtop
        Next

        Return CompSegListNew
    End Function

    ''' <summary>
    ''' Determines if the given compsegment is a horizontal line
    ''' </summary>
    ''' <param name="oCompSeg">Given compsegment</param>
    ''' <returns>True if the given seg is a horz line</returns>
    ''' <remarks></remarks>
    Private Function IsHorizontalLine(ByVal oCompSeg As CompSegment) As Boolean
        Dim bIsHorz As Boolean = False

        'Just make sure that line is horziontal
        If oCompSeg.Seg.SegmentType = SegmentTypes.stLine Then
            ' This tests the joint points, not LineSeg, with a far tighter tolerance than the
            ' 0.03125 used in CalcCompLengths. Arcs are never horizontal.
            If Math.Abs(oCompSeg.StartPoint.Y - oCompSeg.EndPoint.Y) < 0.0000125 Then
                bIsHorz = True
            End If
        End If

        Return bIsHorz

    End Function

    ''' <summary>
    ''' Determines if the given compsegment is a vertical line
    ''' </summary>
    ''' <param name="oCompSeg">Given compsegment</param>
    ''' <returns>True if the given seg is a vertical line</returns>
    ''' <remarks></remarks>
    Private Function IsVerticalLine(ByVal oCompSeg As CompSegment) As Boolean
        Dim bIsVert As Boolean = False

        'Just make sure that line is vert
        If oCompSeg.Seg.SegmentType = SegmentTypes.stLine Then
            ' Same tolerance and rule as IsHorizontalLine, applied to X. Arcs are never vertical.
            If Math.Abs(oCompSeg.StartPoint.X - oCompSeg.EndPoint.X) < 0.0000125 Then
                bIsVert = True
            End If
        End If

        Return bIsVert

    End Function


    ''' <summary>
    ''' Moves both ends along the normal (-sin θ, cos θ). That normal has unit length, so each end
    ''' moves exactly |dist| and the line keeps its length and direction. A negative dist moves the
    ''' line to the other side.
    ''' </summary>
    Private Function OffsetLineForCasing(oSource As LineSegment, dist As Single) As LineSegment
        Dim result As New LineSegment

        ' Get segment angle
        Dim theta As Double = SharedLibrary.DrawingHelpers.GetAngle(oSource)

        ' Set coordinates
        result.StartX = oSource.StartX - dist * Math.Sin(theta)
        ' Example: θ = 0 and dist 2 move (0,0)-(10,0) to (0,2)-(10,2); θ = π/2 shifts X by -2
        ' instead.
        result.StartY = oSource.StartY + dist * Math.Cos(theta)
        result.EndX = oSource.EndX - dist * Math.Sin(theta)
        result.EndY = oSource.EndY + dist * Math.Cos(theta)

        Return result
    End Function


End Class

Public Enum MullLocation
    Left
    Top
    Right
    Bottom
End Enum

Public Enum SegMentType
    CompSegment
    CompSegmentWithOffset
End Enum
