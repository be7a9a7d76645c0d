''' <summary>
''' Base design pattern strategy for implementing segmented ADP shapes
''' </summary>
''' <remarks>
''' This object should only be used to hold segmented shape based ADPs.  No shape is held directly by this object.
''' </remarks>
Public MustInherit Class ASegmentedMullADP
    Inherits AMullADP

    ''' <summary>
    ''' Order matters. Recalculation treats the first segment as the start and the last as the end,
    ''' and each default bound runs up to the next segment.
    ''' </summary>
    Private oSegments As New List(Of AMullSegmentADP)
    Private m_oGridManager As AADPGridManager
    Private m_ResetGridManager As Boolean
    ''' <summary>
    ''' While set, Recalculate and EUEFManagerRecalculate do nothing. This stops segments that relay
    ''' FromChild back to this parent from recursing during the child loop.
    ''' </summary>
    Private m_RecalculatingChildren As Boolean

    ''' <summary>
    ''' Gets shape segments of this design pattern implementation
    ''' </summary>
    ''' <remarks>
    ''' This property is only provide this object to add the stored items to the PropertyChanging and PropertyChanged events.
    ''' </remarks>
    Protected ReadOnly Property Segments() As List(Of AMullSegmentADP)
        Get
            ' This returns the live list. GetSegments hands out an array copy instead, so callers
            ' of that cannot reorder the segments.
            Return Me.oSegments
        End Get
    End Property

    ''' <summary>
    ''' Gets the shape segments of this design pattern implementation
    ''' </summary>
    ''' <returns>Returns all of the segments</returns>
    Public Function GetSegments() As AMullSegmentADP()
        Return Me.Segments.ToArray
    End Function

    ''' <summary>
    ''' Gets the segment that uses the specified bounding ADP
    ''' </summary>
    ''' <param name="BoundingADP">The bounding ADP to search for</param>
    ''' <returns>Returns the matching segment, or Nothing if no segment uses the bounding ADP</returns>
    Public Function GetSegmentByBoundingADP(ByVal BoundingADP As AAdvacnedDrawingParametric) As AMullSegmentADP
        For Each oSegment As AMullSegmentADP In Segments
            ' Matching is by reference, and the first match is returned.
            If oSegment.BoundingADP Is BoundingADP Then
                Return oSegment
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Adds a shape to the segmented ADP
    ''' </summary>
    ''' <param name="SourceSegment">The appropriately defined shape to add to the stratedy pattern</param>
    ''' <returns>Returns True if the AMullSegmentADP was successfully added</returns>
    Public Function AddSegment(ByVal SourceSegment As AMullSegmentADP) As Boolean
        ' A segment already in the list is rejected with False. Otherwise it is appended at the
        ' end regardless of its position, unlike InsertSegmentInOrder.
        If Not Segments.Contains(SourceSegment) Then
            Segments.Add(SourceSegment)

            ' The back reference lets the segment relay its recalculations to this parent.
            SourceSegment.SegmentedADP = Me

            'Properly reset the grid manager
            m_ResetGridManager = True

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds the specified elements to the end of the Segments collection
    ''' </summary>
    ''' <param name="segments"></param>
    ''' <remarks>
    ''' The elements added to the end of the Segments collection in the order in which they are enumerated.
    ''' </remarks>
    Public Sub AddSegments(segments As IEnumerable(Of AMullSegmentADP))
        ' Return values are ignored, so duplicates are skipped silently.
        For Each segment As AMullSegmentADP In segments
            AddSegment(segment)
        Next
    End Sub

    ''' <summary>
    ''' Inserts a shape segmented ADP into the segmented ADP based on its position
    ''' </summary>
    ''' <param name="SourceSegment">The appropriately defined shape to add to the stratedy pattern</param>
    ''' <returns>Returns True if the AMullSegmentADP was successfully added</returns>
    Public Function InsertSegmentInOrder(ByVal SourceSegment As AMullSegmentADP) As Boolean
        If Not Segments.Contains(SourceSegment) Then
            Dim iNewIndex As Integer = -1

            ' The segment goes before the first one whose start is strictly greater, so equal
            ' starts go after existing ones. Example: starts 0, 10, 20 and a new start of 10 give
            ' index 2. If no start is greater, it is appended.
            If MullOrientation = MullOrientations.Horizontal Then
                For intCount As Integer = 0 To Segments.Count - 1 Step 1
                    If Segments(intCount).StartX > SourceSegment.StartX Then
                        iNewIndex = intCount
                        Exit For
                    End If
                Next
            Else
                For intCount As Integer = 0 To Segments.Count - 1 Step 1
                    If Segments(intCount).StartY > SourceSegment.StartY Then
                        iNewIndex = intCount
                        Exit For
                    End If
                Next
            End If

            If iNewIndex < 0 Then
                Me.Segments.Add(SourceSegment)
            Else
                Me.Segments.Insert(iNewIndex, SourceSegment)
            End If

            SourceSegment.SegmentedADP = Me

            'Properly reset the grid manager
            Me.m_ResetGridManager = True

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Removes a shape to the segmented ADP
    ''' </summary>
    ''' <param name="SourceSegment">The appropriately defined shape to remove from the stratedy pattern</param>
    ''' <returns>Returns True if the AMullSegmentADP was successfully removed</returns>
    Public Function RemoveSegment(ByVal SourceSegment As AMullSegmentADP) As Boolean
        Dim intIndex As Integer = Me.Segments.IndexOf(SourceSegment)

        If intIndex >= 0 Then
            Me.RemoveSegementAt(intIndex)
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub RemoveAllSegments()
        ' Removing from the end keeps the remaining indices valid.
        For intCount As Integer = Me.Segments.Count - 1 To 0 Step -1
            Me.RemoveSegementAt(intCount)
        Next
    End Sub

    ''' <summary>
    ''' Removes a shape to the segmented ADP
    ''' </summary>
    ''' <param name="index">The appropriately defined shape to remove from the stratedy pattern</param>
    Private Sub RemoveSegementAt(ByVal index As Integer)
        ' The back reference is cleared first, so a detached segment no longer relays to this
        ' parent.
        Me.Segments(index).SegmentedADP = Nothing
        Me.Segments.RemoveAt(index)

        'Properly reset the grid manager
        Me.m_ResetGridManager = True
    End Sub

    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        If Not m_RecalculatingChildren Then
            MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If
    End Sub

    ''' <summary>
    ''' Relays the recalculation to all of the base level ADPs
    ''' </summary>
    ''' <param name="RecalculationSource">The ADP that was the original source of the recalculation within the ADP tree</param>
    ''' <param name="LastRecalculationSource">The AAdvacnedDrawingParametric that is requested the recalculation.</param>
    Protected Overrides Sub EUEFManagerRecalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        If Not m_RecalculatingChildren Then
            If RecalculationDirection = RecalculationDirections.FromChild Then

                ' FromChild rebuilds this ADP's geometry from the segments. With one segment its
                ' geometry is copied as is. With none, the current geometry stays.
                If Me.Segments.Count = 1 Then
                    Me.SimpleCopyFromExisting(Segments.Item(0))
                ElseIf Me.Segments.Count <> 0 Then
                    Dim oFirstSegment As AMullSegmentADP = Me.Segments.Item(0)
                    Dim oLastSegment As AMullSegmentADP = Me.Segments.Item(Me.Segments.Count - 1)

                    ' Cross-axis values come from the last segment. Along the mull axis the shape
                    ' runs from the first start to the last end. Example: horizontal segments 0–40
                    ' and 50–100 give StartX 0 and Width 100.
                    Dim oShape As New GeneralShapeParametric(Segments.Item(Segments.Count - 1))

                    If Me.MullOrientation = MullOrientations.Horizontal Then
                        oShape.StartX = oFirstSegment.StartX
                        oShape.Width = oLastSegment.EndX - oShape.StartX
                    Else
                        oShape.StartY = oFirstSegment.StartY
                        oShape.Height = oLastSegment.EndY - oShape.StartY
                    End If

                    Me.SimpleCopyFromExisting(oShape)
                End If

                MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
            Else
                ' The base runs first, so this ADP's own bounds are current before they are split
                ' into segments.
                MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

                Dim oBoundingADP As AAdvacnedDrawingParametric
                'Confirm that the strategies have the correct bounding strategies
                'Intersect each base shape
                If MullOrientation = MullOrientations.Horizontal Then
                    Dim dblStartX As Double = Me.StartX
                    Dim dblEndX As Double
                    For intCount As Integer = 0 To Me.Segments.Count - 1 Step 1
                        Dim oADPSeg As AMullSegmentADP = Me.Segments(intCount)
                        oBoundingADP = oADPSeg.BoundingADP

                        ' A segment without a bounding ADP gets a full-height rectangle. It runs
                        ' from the previous bound's end to the next segment's start, or to the
                        ' next segment's bound start if it has one. The last one runs to the mull
                        ' end. Example: mull 0–100 with unbounded segments starting at 0 and 40
                        ' gives 0–40 and 40–100.
                        If oBoundingADP Is Nothing Then
                            oBoundingADP = New GeneralShapeParametric()

                            oBoundingADP.Shape = ExtendedShapes.Rectangle
                            oBoundingADP.StartY = Me.StartY
                            oBoundingADP.Height = Me.Height
                            oBoundingADP.StartX = dblStartX
                            If intCount = Me.Segments.Count - 1 Then
                                dblEndX = Me.EndX
                            Else
                                Dim oNextADPSeg As AMullSegmentADP = Me.Segments(intCount + 1)
                                If oNextADPSeg.BoundingADP Is Nothing Then
                                    dblEndX = oNextADPSeg.StartX
                                Else
                                    dblEndX = oNextADPSeg.BoundingADP.StartX
                                End If
                            End If

                            oBoundingADP.Width = dblEndX - dblStartX

                            oBoundingADP.Recalculate()
                        End If

                        ' A segment takes the intersection only when it has components. Otherwise
                        ' it keeps its previous geometry.
                        Dim oSegGEOM As AAdvacnedDrawingParametric = Me.GetIntersectionObject(oBoundingADP)

                        If oSegGEOM IsNot Nothing AndAlso oSegGEOM.Components.Count > 0 Then
                            oADPSeg.SimpleCopyFromExisting(oSegGEOM)
                        End If

                        ' The next default rectangle starts where this bound ends, whether the
                        ' bound was explicit or generated.
                        dblStartX = oBoundingADP.EndX
                    Next
                Else
                    ' This mirrors the horizontal case along Y, with rectangles spanning the full
                    ' mull width.
                    Dim dblStartY As Double = Me.StartY
                    Dim dblEndY As Double
                    For intCount As Integer = 0 To Me.Segments.Count - 1 Step 1
                        Dim oADPSeg As AMullSegmentADP = Me.Segments(intCount)
                        oBoundingADP = oADPSeg.BoundingADP

                        If oBoundingADP Is Nothing Then
                            oBoundingADP = New GeneralShapeParametric()

                            oBoundingADP.Shape = ExtendedShapes.Rectangle
                            oBoundingADP.StartX = Me.StartX
                            oBoundingADP.Width = Me.Width
                            oBoundingADP.StartY = dblStartY
                            If intCount = Me.Segments.Count - 1 Then
                                dblEndY = Me.EndY
                            Else
                                Dim oNextADPSeg As AMullSegmentADP = Me.Segments(intCount + 1)
                                If oNextADPSeg.BoundingADP Is Nothing Then
                                    dblEndY = oNextADPSeg.StartY
                                Else
                                    dblEndY = oNextADPSeg.BoundingADP.StartY
                                End If
                            End If

                            oBoundingADP.Height = dblEndY - dblStartY

                            oBoundingADP.Recalculate()
                        End If

                        Dim oSegGEOM As AAdvacnedDrawingParametric = Me.GetIntersectionObject(oBoundingADP)

                        If oSegGEOM IsNot Nothing AndAlso oSegGEOM.Components.Count > 0 Then
                            oADPSeg.SimpleCopyFromExisting(oSegGEOM)
                        End If

                        dblStartY = oBoundingADP.EndY
                    Next
                End If

                Try
                    ' The flag covers only the child loop, and Finally clears it even if a segment
                    ' throws.
                    m_RecalculatingChildren = True

                    For Each oSegment As AMullSegmentADP In Me.Segments
                        oSegment.Recalculate()
                    Next
                Finally
                    m_RecalculatingChildren = False
                End Try
            End If
        End If
    End Sub

    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)
    End Sub

    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim strBuilder As String = ""
        Select Case SourceNode.Name
            Case Else
                strBuilder &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return strBuilder
    End Function

End Class
