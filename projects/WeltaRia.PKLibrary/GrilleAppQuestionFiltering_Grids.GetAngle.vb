' Geometry and bookkeeping helpers for grouping drawn segments into lites. GlassGrilleCNC measures
' directions in radians, finds which TDLLite already holds a segment, compares Singles within a
' tolerance, and tallies complete lites by shape into three counters that go to the server log.
' SegmentCompare orders PointF values either by Y then X in one of four axis directions, or by
' angle about a center point measured from a start point's angle. TDLLite keeps CNC and DLO
' segment lists, tests whether the pooled segments form a closed outline, and sorts that outline
' into Rectangle, Polygon or Radius. CountLites reads IsFullLite and TDLShape, and both recompute
' from the current lists on every read.
Imports System.IO.File
Imports ZALDETIA.Data
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTabControl
Imports System.Drawing
Imports ZALDETIA.Language
Imports System.Runtime.InteropServices
Imports ZALDETIA.Utilities
Imports TormeVex
Imports System.Math
Imports ZALDETIA.RenderControl

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

    Partial Public Class GlassGrilleCNC

        ''' <summary>
        ''' Returns the direction from start to end in radians, within [0, 2π), with 0 along +X and
        ''' angles growing toward +Y. When both X values agree to 8 decimals the direction is taken
        ''' as vertical: π/2 if Y rises, otherwise 3π/2, which also covers two coincident points.
        ''' Otherwise atan of the absolute slope gives a base angle from 0 to π/2, and the quadrant
        ''' tests below place it. Example: (0,0)→(-1,-1) has base π/4 and falls in the third
        ''' quadrant, giving 5π/4.
        ''' </summary>
        Private Function GetAngle(ByVal TempStartX As Single, _
               ByVal TempStartY As Single, _
               ByVal TempEndX As Single, _
               ByVal TempEndY As Single) As Double

            Dim TempAngle As Double

            If Round(TempStartX, 8) = Round(TempEndX, 8) Then
                If TempStartY < TempEndY Then
                    TempAngle = 90.0# * (Math.PI / 180)
                Else
                    TempAngle = 270.0# * (Math.PI / 180)
                End If
            Else

                TempAngle = Atan(Math.Abs((TempStartY - TempEndY) / (TempStartX - TempEndX)))

                If TempStartX < TempEndX Then
                    If TempStartY < TempEndY Then
                        '1st quad
                        TempAngle = TempAngle
                    Else
                        '4th quad
                        TempAngle = 2 * Math.PI - TempAngle
                    End If
                Else
                    If TempStartY < TempEndY Then
                        '2nd quad
                        TempAngle = Math.PI - TempAngle
                    Else
                        '3rd quad
                        TempAngle = Math.PI + TempAngle
                    End If

                End If

            End If

            ' A run straight to the right lands in the fourth-quadrant branch because Y is not
            ' strictly rising, which gives 2π − 0 = 2π. This loop folds that result to 0 so every
            ' result stays below 2π.
            While TempAngle >= (2 * Math.PI)
                TempAngle -= (2 * Math.PI)
            End While

            Return TempAngle

        End Function


        ''' <summary>
        ''' Single-segment form of the lookup. It passes Nothing as the second segment.
        ''' </summary>
        Private Function FindExistingTDL(ByVal iSeg As ISegment) As TDLLite
            Return FindExistingTDL(iSeg, Nothing)
        End Function
        ''' <summary>
        ''' Scans TDLLites in order and returns the first lite whose CNC or DLO list contains either
        ''' segment, or Nothing if no lite does. Or does not short-circuit, so all four Contains
        ''' calls run for each lite it checks.
        ''' </summary>
        Private Function FindExistingTDL(ByVal iSeg As ISegment,
                                    ByVal iSeg2 As ISegment) As TDLLite
            For Each oTDL As TDLLite In TDLLites
                If oTDL.CNCSegments.Contains(iSeg) Or oTDL.CNCSegments.Contains(iSeg2) Or _
                    oTDL.DLOSegments.Contains(iSeg) Or oTDL.DLOSegments.Contains(iSeg2) Then
                    Return oTDL
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' True when the two numbers, each first passed through RoundMe with the same tol, differ
        ''' by no more than tol once the gap is rounded to 4 decimals.
        ''' </summary>
        Private Function CheckMe(ByVal Num1 As Single, ByVal Num2 As Single, ByVal tol As Single) As Boolean
            Dim diff As Single

            diff = Math.Abs(RoundMe(Num1, tol) - RoundMe(Num2, tol))
            If Round(diff, 4) <= tol Then Return True
            ' Repeats the test after a text round trip to Single, so the rounded gap is compared
            ' at Single precision, the same precision tol has. A gap that fails the Double
            ' comparison above can still pass here.
            If CSng(Round(diff, 4).ToString) <= tol Then Return True

            Return False
        End Function


        ''' <summary>
        ''' Passes the value through GeneralMath.Round with tol and Nearest, trims it to 6 and then
        ''' 5 decimals, and applies GeneralMath.Round again. The result therefore ends on that
        ''' rounding after the decimal trim, not before it.
        ''' </summary>
        Private Function RoundMe(ByVal num As Single, ByVal tol As Single) As Single
            num = GeneralMath.Round(num, tol, GeneralMath.RoundDirection.Nearest)
            num = Round(Round(num, 6), 5)
            num = GeneralMath.Round(num, tol, GeneralMath.RoundDirection.Nearest)
            Return num
        End Function

        ''' <summary>
        ''' Recounts from zero on each call, so repeated calls do not add to earlier totals. Only
        ''' lites reporting IsFullLite are counted, each under its TDLShape.
        ''' </summary>
        Public Sub CountLites()
            Dim oTDL As TDLLite

            RadiusLiteCount = 0
            RectangelLiteCount = 0
            PolygonLiteCount = 0


            ' IsFullLite and TDLShape are recomputed for each lite on every read. IsFullLite also
            ' writes its own three log lines, so per-lite results appear in the log before these
            ' totals.
            For Each oTDL In TDLLites
                If oTDL.IsFullLite Then
                    ' A shape value other than these three adds to no counter.
                    Select Case oTDL.TDLShape
                        Case GrilleAppQuestionFiltering_Grids.TDLGLassShape.Radius
                            RadiusLiteCount += 1
                        Case GrilleAppQuestionFiltering_Grids.TDLGLassShape.Rectangle
                            RectangelLiteCount += 1
                        Case GrilleAppQuestionFiltering_Grids.TDLGLassShape.Polygon
                            PolygonLiteCount += 1
                    End Select
                End If
            Next

            WriteServerLog(String.Format("{0}={1}", "RadiusLiteCount", RadiusLiteCount), False)
            WriteServerLog(String.Format("{0}={1}", "PolygonLiteCount", PolygonLiteCount), False)
            WriteServerLog(String.Format("{0}={1}", "RectangelLiteCount", RectangelLiteCount), False)

        End Sub

    End Class


    ''' <summary>
    ''' Comparer for sorting PointF lists. The four axis directions order by Y first and X second.
    ''' The two radius directions order by angle about a center, starting from the start point's
    ''' angle.
    ''' </summary>
    Public Class SegmentCompare
        Implements IComparer(Of PointF)

        ''' <summary>
        ''' The first four values pair a horizontal order (left or right first) with a vertical
        ''' order (bottom or top first). The last two walk around a center.
        ''' </summary>
        Public Enum SortDirection
            LeftToRightBottomToTop = 0
            LeftToRightTopToBottom = 1
            RightToLeftBottomToTop = 2
            RightToLeftTopToBottom = 3
            RadiusClockwise = 4
            RadiusCounterClockwise = 5
        End Enum

        Private m_CenterP As PointF
        Private m_StartP As PointF
        Private m_EndP As PointF
        Private m_eSortDirection As SortDirection
        Public Function Compare(ByVal x As PointF,
                                ByVal y As PointF) As Integer Implements System.Collections.Generic.IComparer(Of PointF).Compare
            Dim oPointyObject As PointF
            Dim oPointXObject As PointF
            Dim dStartAngle As Single
            Dim dEndAngle As Single
            oPointXObject = x
            oPointyObject = y

            If IsNothing(m_CenterP) Then
                Select Case m_eSortDirection
                    Case SortDirection.RadiusClockwise, SortDirection.RadiusCounterClockwise
                        m_eSortDirection = SortDirection.LeftToRightBottomToTop
                End Select
            End If

            Select Case m_eSortDirection
                Case SortDirection.RadiusClockwise, SortDirection.RadiusCounterClockwise
                    If Not IsNothing(m_StartP) And Not IsNothing(m_EndP) Then
                        dStartAngle = GetAngle(m_CenterP.X, m_CenterP.Y, m_StartP.X, m_StartP.Y)
                        dEndAngle = GetAngle(m_CenterP.X, m_CenterP.Y, m_EndP.X, m_EndP.Y)

                    End If

                    'order based on the angle distance.
                    If Not IsNothing(m_CenterP) Then
                        Dim dPointXAngle As Single
                        Dim dPointYAngle As Single
                        ' Each point's angle is the direction from the center to that point, taken
                        ' from this class's own GetAngle.
                        dPointXAngle = GetAngle(m_CenterP.X, m_CenterP.Y, oPointXObject.X, oPointXObject.Y)
                        dPointYAngle = GetAngle(m_CenterP.X, m_CenterP.Y, oPointyObject.X, oPointyObject.Y)


                        ' Each angle is taken from the start point's angle in the sort's own
                        ' direction, so the sweep stays continuous across the 0/2π seam and every
                        ' pair is measured alike. Example: clockwise from 200°, 350° becomes
                        ' -10° and comes after 90°. A point within 0.00001 of the start keeps
                        ' its angle.
                        If m_eSortDirection = SortDirection.RadiusClockwise Then
                            If dPointXAngle > dStartAngle + 0.00001 Then dPointXAngle = dPointXAngle - (2 * Math.PI)
                            If dPointYAngle > dStartAngle + 0.00001 Then dPointYAngle = dPointYAngle - (2 * Math.PI)
                        Else
                            If dPointXAngle < dStartAngle - 0.00001 Then dPointXAngle = dPointXAngle + (2 * Math.PI)
                            If dPointYAngle < dStartAngle - 0.00001 Then dPointYAngle = dPointYAngle + (2 * Math.PI)
                        End If

                        ' Clockwise ranks points by falling adjusted angle and counterclockwise by
                        ' rising angle. Example: counterclockwise from a start at 10°, a point at
                        ' 5° becomes 365° and sorts after a point at 40°. Equal angles return 0,
                        ' so two points on the same ray from the center tie whatever their
                        ' distance.
                        If dPointYAngle > dPointXAngle Then
                            Select Case m_eSortDirection
                                Case SortDirection.RadiusClockwise
                                    Return (1)
                                Case SortDirection.RadiusCounterClockwise
                                    Return (-1)
                            End Select
                        ElseIf dPointYAngle < dPointXAngle Then
                            Select Case m_eSortDirection
                                Case SortDirection.RadiusClockwise
                                    Return (-1)
                                Case SortDirection.RadiusCounterClockwise
                                    Return (1)
                            End Select
                        Else
                            Return (0)
                        End If
                    End If
            End Select

            ' Axis directions use Y as the main key and X only to break ties. Example,
            ' LeftToRightBottomToTop: (5,1) comes before (0,2) because the lower Y wins, and (0,1)
            ' comes before (5,1).
            If (oPointXObject.Y = oPointyObject.Y) Then
                If (oPointXObject.X = oPointyObject.X) Then
                    Return (0)
                ElseIf (oPointXObject.X < oPointyObject.X) Then
                    Select Case m_eSortDirection
                        Case SortDirection.LeftToRightBottomToTop, SortDirection.LeftToRightTopToBottom
                            Return (-1)
                        Case SortDirection.RightToLeftBottomToTop, SortDirection.RightToLeftTopToBottom
                            Return (1)
                    End Select
                Else
                    Select Case m_eSortDirection
                        Case SortDirection.LeftToRightBottomToTop, SortDirection.LeftToRightTopToBottom
                            Return (1)
                        Case SortDirection.RightToLeftBottomToTop, SortDirection.RightToLeftTopToBottom
                            Return (-1)
                    End Select
                End If
            ElseIf (oPointXObject.Y > oPointyObject.Y) Then
                Select Case m_eSortDirection
                    Case SortDirection.LeftToRightBottomToTop, SortDirection.RightToLeftBottomToTop
                        Return (1)
                    Case SortDirection.LeftToRightTopToBottom, SortDirection.RightToLeftTopToBottom
                        Return (-1)
                End Select
            ElseIf (oPointXObject.Y < oPointyObject.Y) Then
                Select Case m_eSortDirection
                    Case SortDirection.LeftToRightBottomToTop, SortDirection.RightToLeftBottomToTop
                        Return (-1)
                    Case SortDirection.LeftToRightTopToBottom, SortDirection.RightToLeftTopToBottom
                        Return (1)
                End Select
            Else
                Return (0)
            End If

            If (oPointXObject.X = oPointyObject.X) Then
                Return (0)
            ElseIf (oPointXObject.X < oPointyObject.X) Then
                Select Case m_eSortDirection
                    Case SortDirection.LeftToRightBottomToTop, SortDirection.LeftToRightTopToBottom
                        Return (-1)
                    Case SortDirection.RightToLeftBottomToTop, SortDirection.RightToLeftTopToBottom
                        Return (1)
                End Select
            Else
                Select Case m_eSortDirection
                    Case SortDirection.LeftToRightBottomToTop, SortDirection.LeftToRightTopToBottom
                        Return (1)
                    Case SortDirection.RightToLeftBottomToTop, SortDirection.RightToLeftTopToBottom
                        Return (-1)
                End Select
            End If

        End Function

        ''' <summary>
        ''' Sets only the direction. The center, start and end points keep their default PointF
        ''' values.
        ''' </summary>
        Public Sub New(ByVal SortBy As SortDirection)
            m_eSortDirection = SortBy
        End Sub

        ''' <summary>
        ''' Angles are measured about BrabeRen, and Compare takes each from StartAngleP's angle.
        ''' </summary>
        Public Sub New(ByVal sortBy As SortDirection, _
                       ByVal BrabeRen As PointF, _
                       ByVal StartAngleP As PointF, _
                       ByVal endAngleP As PointF)

            m_eSortDirection = sortBy
            m_CenterP = BrabeRen
            m_StartP = StartAngleP
            m_EndP = endAngleP
        End Sub

        ''' <summary>
        ''' Direction of a line from its start point to its end point.
        ''' </summary>
        Private Function GetAngle(ByVal oLine As LineSegment) As Double
            GetAngle = GetAngle(oLine.StartX, oLine.StartY, _
                                   oLine.EndX, oLine.EndY)
        End Function

        ''' <summary>
        ''' Direction of a grille bar from its drawn start to its drawn end.
        ''' </summary>
        Private Function GetAngle(ByVal oGB As GrilleBar) As Double
            GetAngle = GetAngle(oGB.DrawStartX, oGB.DrawStartY, _
                                   oGB.DrawEndX, oGB.DrawEndY)
        End Function

        ''' <summary>
        ''' Same calculation as GlassGrilleCNC.GetAngle: the direction from start to end in radians,
        ''' within [0, 2π). Example: (0,0)→(-1,1) has base π/4 and falls in the second quadrant,
        ''' giving 3π/4.
        ''' </summary>
        Private Function GetAngle(ByVal TempStartX As Single, _
               ByVal TempStartY As Single, _
               ByVal TempEndX As Single, _
               ByVal TempEndY As Single) As Double

            Dim TempAngle As Double

            If Round(TempStartX, 8) = Round(TempEndX, 8) Then
                If TempStartY < TempEndY Then
                    TempAngle = 90.0# * (Math.PI / 180)
                Else
                    TempAngle = 270.0# * (Math.PI / 180)
                End If
            Else

                TempAngle = Atan(Math.Abs((TempStartY - TempEndY) / (TempStartX - TempEndX)))

                If TempStartX < TempEndX Then
                    If TempStartY < TempEndY Then
                        '1st quad
                        TempAngle = TempAngle
                    Else
                        '4th quad
                        TempAngle = 2 * Math.PI - TempAngle
                    End If
                Else
                    If TempStartY < TempEndY Then
                        '2nd quad
                        TempAngle = Math.PI - TempAngle
                    Else
                        '3rd quad
                        TempAngle = Math.PI + TempAngle
                    End If

                End If

            End If

            ' Folds the exact 2π produced by a rightward horizontal run back to 0.
            While TempAngle >= (2 * Math.PI)
                TempAngle -= (2 * Math.PI)
            End While

            Return TempAngle

        End Function
    End Class


    Partial Public Class TDLLite
        Implements IComparable(Of TDLLite)

        ''' <summary>
        ''' CNC and DLO lists hold the lite's outline. IsCompleteTDL and GetTDLShape both pool the
        ''' two lists and treat them as one outline.
        ''' </summary>
        Private m_alCNCSegments As SegmentList
        Private m_alDLOSegments As SegmentList
        Private m_alTestDLOSegments As SegmentList
        Private m_alTestCNCSegments As SegmentList
        Private m_bFullLite As Boolean
        Private m_eTDLShape As GrilleAppQuestionFiltering_Grids.TDLGLassShape
        Private m_iID As Integer
        Private m_ADP As GeneralShapeParametric

        ''' <summary>
        ''' The getter creates an empty list when none is held, even after Nothing was assigned, so
        ''' readers of this property never get Nothing. The same holds for the other three list
        ''' properties.
        ''' </summary>
        Property DLOSegments() As SegmentList
            Get
                If IsNothing(m_alDLOSegments) Then
                    m_alDLOSegments = New SegmentList
                End If
                Return m_alDLOSegments
            End Get
            Set(ByVal Value As SegmentList)
                m_alDLOSegments = Value
            End Set
        End Property
        Property CNCSegments() As SegmentList
            Get
                If IsNothing(m_alCNCSegments) Then
                    m_alCNCSegments = New SegmentList
                End If
                Return m_alCNCSegments
            End Get
            Set(ByVal Value As SegmentList)
                m_alCNCSegments = Value
            End Set
        End Property

        ''' <summary>
        ''' Test lists follow the same lazy creation rule but take no part in the completeness or
        ''' shape checks.
        ''' </summary>
        Property TestDLOSegments() As SegmentList
            Get
                If m_alTestDLOSegments Is Nothing Then
                    m_alTestDLOSegments = New SegmentList
                End If
                Return m_alTestDLOSegments
            End Get
            Set(ByVal Value As SegmentList)
                m_alTestDLOSegments = Value
            End Set
        End Property
        Property TestCNCSegments() As SegmentList
            Get
                If m_alTestCNCSegments Is Nothing Then
                    m_alTestCNCSegments = New SegmentList
                End If
                Return m_alTestCNCSegments
            End Get
            Set(ByVal Value As SegmentList)
                m_alTestCNCSegments = Value
            End Set
        End Property


        Property ID() As Integer
            Get
                Return m_iID
            End Get
            Set(ByVal Value As Integer)
                m_iID = Value
            End Set
        End Property


        ''' <summary>
        ''' Recomputed by GetTDLShape on every read, so it always reflects the lists' current
        ''' contents.
        ''' </summary>
        Public ReadOnly Property TDLShape() As GrilleAppQuestionFiltering_Grids.TDLGLassShape
            Get
                Return GetTDLShape()
            End Get
        End Property

        ''' <summary>
        ''' Recomputed by IsCompleteTDL on every read. Each read also writes three server log lines.
        ''' </summary>
        Public ReadOnly Property IsFullLite() As Boolean
            Get
                Return IsCompleteTDL()
            End Get
        End Property


        Public ReadOnly Property ADP() As GeneralShapeParametric
            Get
                Return m_ADP
            End Get
        End Property

        Public Property Offsets() As OffsetSettings


        ''' <summary>
        ''' Adds the segment only if the list does not already contain it, and returns True only
        ''' when it was added. A Nothing list is not handled here; the Add wrappers always pass the
        ''' lazily created lists.
        ''' </summary>
        Public Function addSegment(ByVal iSeg As ISegment,
                                ByVal ActualSegmentList As SegmentList) As Boolean

            If (Not ActualSegmentList.Contains(iSeg)) Then
                ActualSegmentList.Add(iSeg)
                Return (True)
            Else
                Return (False)
            End If
        End Function

        ''' <summary>
        ''' Returns True whenever iSegs is present, even if every item was already in the list and
        ''' nothing was added. The result of each single add is ignored.
        ''' </summary>
        Public Function addSegments(ByVal iSegs As SegmentList,
                                 ByVal ActualSegmentList As SegmentList) As Boolean
            Dim iSeg As ISegment

            If Not IsNothing(iSegs) Then
                For Each iSeg In iSegs
                    Call addSegment(iSeg, ActualSegmentList)
                Next
                Return (True)
            Else
                Return (False)
            End If

        End Function

        Public Function AddCNCSegments(ByVal iSegs As SegmentList) As Boolean
            Return (addSegments(iSegs, CNCSegments))
        End Function

        Public Function AddDLOSegments(ByVal iSegs As SegmentList) As Boolean
            Return (addSegments(iSegs, DLOSegments))
        End Function

        Public Function AddCNCSegment(ByVal iSeg As ISegment) As Boolean
            Return (addSegment(iSeg, CNCSegments))
        End Function

        Public Function AddDLOSegment(ByVal iSeg As ISegment) As Boolean
            Return (addSegment(iSeg, DLOSegments))
        End Function


        ''' <summary>
        ''' A lite counts as complete when every segment in the pooled CNC and DLO lists has both
        ''' its start and its end touching some other segment. Touching means lying on that
        ''' segment's line span or arc, so a T-junction counts as well as a shared corner.
        ''' </summary>
        Public Function IsCompleteTDL() As Boolean
            Dim bAtLeastOneEndPt As Boolean
            Dim bAtLeastOneStartPt As Boolean
            Dim iSeg As ISegment
            Dim JSeg As ISegment
            Dim TempConnSegs As New SegmentList
            Dim bFullLite As Boolean = False
            Dim oHT As New Hashtable

            ' DLO segments go first, then CNC, and the pair loop below compares each segment with
            ' every other object in the pool. Reference identity (Is) is what keeps a segment from
            ' matching itself.
            TempConnSegs.AddRange(DLOSegments)
            TempConnSegs.AddRange(CNCSegments)

            For Each iSeg In TempConnSegs
                Dim bBothEndPtsConn As Boolean
                bAtLeastOneStartPt = False
                bAtLeastOneEndPt = False
                For Each JSeg In TempConnSegs
                    If Not iSeg Is JSeg Then

                        ' When the other segment is a line, this checks whether iSeg's own ends
                        ' lie on it. When iSeg is an arc, it also checks whether the line's ends
                        ' lie on iSeg's arc and credits iSeg's matching flag.
                        Select Case JSeg.SegmentType
                            Case SegmentTypes.stLine
                                If IsPointOnLine(CType(JSeg, LineSegment), iSeg.GetStartPoint) Then bAtLeastOneStartPt = True
                                If IsPointOnLine(CType(JSeg, LineSegment), iSeg.GetEndPoint) Then bAtLeastOneEndPt = True

                                Select Case iSeg.SegmentType
                                    Case SegmentTypes.stRadius
                                        If IsPointOnArc(CType(iSeg, RadiusSegment), JSeg.GetStartPoint) Then bAtLeastOneStartPt = True
                                        If IsPointOnArc(CType(iSeg, RadiusSegment), JSeg.GetEndPoint) Then bAtLeastOneEndPt = True
                                End Select
                            ' When the other segment is an arc, this checks whether iSeg's ends
                            ' lie on that arc.
                            Case SegmentTypes.stRadius
                                If IsPointOnArc(CType(JSeg, RadiusSegment), iSeg.GetStartPoint) Then bAtLeastOneStartPt = True
                                If IsPointOnArc(CType(JSeg, RadiusSegment), iSeg.GetEndPoint) Then bAtLeastOneEndPt = True

                                Select Case iSeg.SegmentType
                                    Case SegmentTypes.stRadius
                                        Dim TheRadius1 As RadiusSegment = iSeg
                                        Dim TheRadius As RadiusSegment = JSeg
                                        ' For two arcs, the fixed StartAngle and angle-sum
                                        ' thresholds credit an end or a start even when the point
                                        ' tests above do not match. The first test also needs
                                        ' JSeg's start and end angles to sum to exactly zero.
                                        If TheRadius1.StartAngle > 6.278821984049601 And (TheRadius.EndAngle + (TheRadius.StartAngle)) = 0 Then
                                            bAtLeastOneEndPt = True
                                        End If
                                        If (TheRadius1.StartAngle + TheRadius1.EndAngle) < (0.004363323129985824) And TheRadius.StartAngle > 6.278821984049601 Then
                                            bAtLeastOneStartPt = True
                                        End If
                                End Select

                        End Select
                    End If
                    ' Stops scanning partners as soon as both ends of iSeg are joined.
                    If bAtLeastOneStartPt Then
                        If bAtLeastOneEndPt Then
                            Exit For
                        End If
                    End If
                Next
                bBothEndPtsConn = (bAtLeastOneEndPt And bAtLeastOneStartPt)
                ' The hashtable only records which outcomes occurred, True, False or both, across
                ' all segments.
                If Not oHT.ContainsKey(bBothEndPtsConn) Then oHT.Add(bBothEndPtsConn, 1)
            Next

            bFullLite = True

            ' The lite is complete only when the sole recorded outcome is True. Example: four
            ' lines meeting at corners record only True and pass. One dangling line adds a False
            ' key, so there are two keys and the lite fails. An empty pool records no keys and
            ' also fails.
            If oHT.Keys.Count = 1 AndAlso oHT.ContainsKey(False) Then
                bFullLite = False
            ElseIf oHT.Keys.Count > 1 Then
                bFullLite = False
            ElseIf oHT.Keys.Count = 0 Then
                bFullLite = False
            End If

            m_bFullLite = bFullLite

            WriteServerLog("TDLCNCSegsCount = " & CNCSegments.Count, False)
            WriteServerLog("TDLDLOSegsCount = " & DLOSegments.Count, False)
            WriteServerLog("TDLComplete = " & bFullLite, False)

            Return bFullLite

        End Function

        ''' <summary>
        ''' Starts from Rectangle, which survives only for exactly four segments whose lines are all
        ''' axis-aligned. Any arc in either list then overrides the result with Radius, whatever the
        ''' count.
        ''' </summary>
        Public Function GetTDLShape() As GrilleAppQuestionFiltering_Grids.TDLGLassShape
            Dim iSeg As ISegment
            Dim ntot As Integer

            m_eTDLShape = GrilleAppQuestionFiltering_Grids.TDLGLassShape.Rectangle
            ntot = CNCSegments.Count + DLOSegments.Count
            ' Example: five axis-aligned lines give Polygon here. Three lines plus one arc pass
            ' this count test, and the arc loops below then make the result Radius.
            If ntot <> 4 Then
                m_eTDLShape = GrilleAppQuestionFiltering_Grids.TDLGLassShape.Polygon
            Else
                Dim bAllStraight As Boolean
                Dim alTDL As New SegmentList
                Dim LineSeg As LineSegment

                alTDL.AddRange(CNCSegments)
                alTDL.AddRange(DLOSegments)

                bAllStraight = True

                For Each iSeg In alTDL
                    If iSeg.SegmentType = SegmentTypes.stLine Then
                        LineSeg = iSeg
                        ' A line counts as straight when its X span or its Y span is within
                        ' 0.0001, meaning horizontal or vertical. Arcs are skipped in this loop.
                        ' The test looks only at count and orientation, not at whether the four
                        ' pieces actually close a rectangle.
                        If Math.Abs(LineSeg.StartX - LineSeg.EndX) <= 0.0001 OrElse Math.Abs(LineSeg.StartY - LineSeg.EndY) <= 0.0001 Then
                            'its a 90 or 0 degree line
                        Else
                            bAllStraight = False
                            Exit For
                        End If
                    End If
                Next


                If Not bAllStraight Then m_eTDLShape = GrilleAppQuestionFiltering_Grids.TDLGLassShape.Polygon
            End If

            For Each iSeg In CNCSegments
                Select Case iSeg.SegmentType
                    Case SegmentTypes.stRadius
                        m_eTDLShape = GrilleAppQuestionFiltering_Grids.TDLGLassShape.Radius
                End Select
            Next

            For Each iSeg In DLOSegments
                Select Case iSeg.SegmentType
                    Case SegmentTypes.stRadius
                        m_eTDLShape = GrilleAppQuestionFiltering_Grids.TDLGLassShape.Radius
                End Select
            Next

            Return m_eTDLShape

        End Function

        ''' <summary>
        ''' Passes the point first and the segment second to the IsPointOnLine overload that takes
        ''' them in that order.
        ''' </summary>
        Private Function IsPointOnLine(ByVal LineSeg As LineSegment, ByVal oPoint As PointF) As Boolean
            Return IsPointOnLine(oPoint, LineSeg)
        End Function

        ''' <summary>
        ''' Three tests in turn: the point lies within 0.0001 of the infinite line, it lies on the
        ''' start's forward ray, and it is no farther from the start than the line is long. A point
        ''' exactly at the start is accepted by the fallback branch.
        ''' </summary>
        Private Function IsPointOnLine(ByVal LineSeg As LineSegment, ByVal oPoint As Point) As Boolean
            Dim dIntercept As Double
            Dim dSlope As Double
            Dim dDistance As Double
            Dim bOnLine As Boolean = False
            Dim dTol As Double = 0.0001

            ' A near-vertical line would make the slope divide by almost zero, so its distance is
            ' just the horizontal gap to the line's X.
            If Math.Abs(LineSeg.EndX - LineSeg.StartX) < dTol Then
                dDistance = Math.Abs(LineSeg.EndX - oPoint.X)
            Else
                dSlope = (LineSeg.EndY - LineSeg.StartY) / (LineSeg.EndX - LineSeg.StartX)
                ' Slope-intercept form and perpendicular distance |y − m·x − b| / √(m² + 1).
                ' Example: the line (0,0)→(4,2) has m = 0.5 and b = (4·0 − 0·2)/4 = 0, so the
                ' point (2,1) is at distance 0.
                dIntercept = (LineSeg.EndX * LineSeg.StartY - LineSeg.StartX * LineSeg.EndY) / (LineSeg.EndX - LineSeg.StartX)
                dDistance = Math.Abs(oPoint.Y - dSlope * oPoint.X - dIntercept) / Math.Sqrt(dSlope ^ 2 + 1)
            End If

            If dDistance < dTol Then
                Dim dLineAngle As Double = GetAngle(LineSeg)
                Dim dPointAngle As Double = GetAngle(LineSeg.StartX, LineSeg.StartY, oPoint.X, oPoint.Y)
                ' The point lies on the segment's side of the start when the direction from the
                ' start to it matches the line's direction, including a match across the 0/2π
                ' seam. Example: (6,3) matches the line (0,0)→(4,2), but √45 ≈ 6.708 exceeds the
                ' length √20 ≈ 4.472, so it is rejected. Both distances are trimmed to 6 and then
                ' 5 decimals before being compared.
                If Math.Abs(dLineAngle - dPointAngle) < dTol OrElse (2 * Math.PI) - Math.Abs(dLineAngle - dPointAngle) < dTol Then
                    Dim dLineLength As Double = Math.Sqrt((LineSeg.StartX - Math.Round(Math.Round(LineSeg.EndX, 6), 5)) ^ 2 + (LineSeg.StartY - Math.Round(Math.Round(LineSeg.EndY, 6), 5)) ^ 2)
                    Dim dPointDistance As Double = Math.Sqrt((LineSeg.StartX - oPoint.X) ^ 2 + (LineSeg.StartY - oPoint.Y) ^ 2)
                    If dPointDistance > -dTol Then
                        If Math.Round(Math.Round(dPointDistance, 6), 5) <= Math.Round(Math.Round(dLineLength, 6), 5) + dTol Then
                            bOnLine = True
                        End If
                    End If
                Else
                    ' Reached when the directions differ, as for a point behind the start such as
                    ' (-2,-1), or for the start itself. A coincident point gets GetAngle's
                    ' vertical 3π/2, so it can only pass through this distance test, which accepts
                    ' it at distance 0.
                    Dim dStartDistance As Double = Math.Sqrt((LineSeg.StartX - oPoint.X) ^ 2 + (LineSeg.StartY - oPoint.Y) ^ 2)
                    If dStartDistance <= dTol Then
                        bOnLine = True
                    End If
                End If
            End If

            Return bOnLine
        End Function

    End Class


End Class
