' Adds drawing primitives to window units: a double-headed arrow outline with a centre line on
' CGImyQ windows, a "Top Down Section" outline for the bottom windows laid side by side, and side
' 1 / side 2 width dimensions for corner unit sets. DrawCGIMyQ and DrawOperationSection each build
' a LayerContainer of lines or a region and attach it to the oPC of the window or sub-unit it
' describes. DrawOperationSection chains one rectangle segment list per bottom window from left to
' right. It then uses GetOAValues, which relies on GetArcWidthHeight for arc segments, to find the
' combined extents it passes to DrawTopDownOperation. DrawMiscWindowDimensionLines sums window and
' mull widths per side for each window set, merges sets that share a StartY and adds two width
' dimensions per group. RotatePoint turns a point about an origin by an angle in radians.
Option Explicit On

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

#Region "Top Down Section"

    ''' <summary>
    ''' Gives CGImyQ windows a "Pet Door Detail" layer. If a window has PedDoor sub-units, the
    ''' figure goes on the first Wood Panel of the first door, sized to that panel. Otherwise it
    ''' goes on the window itself, inside a box in its first panel sized from the window set's panel
    ''' count. A Nothing common draws nothing. A window with doors but no Wood Panel, or with no
    ''' doors and no positive panel count, gets no layer.
    ''' </summary>
    Private Sub DrawCGIMyQ(ByVal SourceCommon As VSACommon)
        If SourceCommon Is Nothing Then
            Exit Sub
        End If

        'Loop through every window in the common, looking only at CGI my Q Windows
        For Each NxtWindow As AWindow In SourceCommon.Windows
            If CSSharedFunctions.CC_IsCGImyQ(NxtWindow) Then

                Dim sDetailName As String = "Pet Door Detail"
                ' Whether this list is empty picks the branch below: a non-empty list puts the
                ' detail on a door's panel, an empty one falls through to the panel-count branch.
                Dim oPDoorList As WindowList = NxtWindow.SubUnits.GetByType(SubUnitTypes.PedDoor)
                ' iDoorIndex is never changed from 0, so the loop below only acts on the first
                ' door, and the fallback branch always uses the first panel with an offset of 0.
                Dim iDoorIndex As Integer = 0
                If oPDoorList.Count > 0 Then
                    For iIndex As Integer = 0 To oPDoorList.Count - 1
                        If iIndex = iDoorIndex Then
                            ' The Exit For at the end of this body means only the first "Wood
                            ' Panel" found under the door gets a layer; a door with none gets
                            ' nothing.
                            For Each oPieProtLine As AWindow In CommonConstants.FindSubUnits(oPDoorList(iIndex), "Wood Panel")

                                ' Every point below is the panel's StartX/StartY plus a fraction
                                ' of its Width/Height, so the figure scales with the panel it is
                                ' drawn on.
                                Dim oLayer As New Controls.RenderControl.Primes.LayerContainer(sDetailName)
                                Dim sngStartX As Single = oPieProtLine.StartX
                                Dim sngStartY As Single = oPieProtLine.StartY
                                Dim sngEndX As Single = oPieProtLine.EndX
                                Dim sngEndY As Single = oPieProtLine.EndY
                                Dim sngWidth As Single = oPieProtLine.Width
                                Dim sngHeight As Single = oPieProtLine.Height

                                ' The centre line spans the full panel height, pulled in by 0.5 at
                                ' both ends; it uses EndY for the far end, while the arrow below
                                ' works from StartY plus fractions of Height.
                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth / 2, sngStartY + 0.5, sngStartX + sngWidth / 2, sngEndY - 0.5, 0.1, System.Drawing.Color.Black, 0))

                                ' These ten DrawLine calls trace one closed outline, each starting
                                ' where the previous one ended. It starts at the tip at 0.25 of
                                ' the width and 0.5 of the height and passes round one arrowhead
                                ' spanning 0.25 to 0.75 of the height. It then follows the shaft
                                ' edges at 0.625 and 0.375, passes the other tip at 0.75 of the
                                ' width and returns to the start. For a 40 by 80 panel at (0, 0),
                                ' the tips fall at (10, 40) and (30, 40).
                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.25, sngStartY + sngHeight * 0.5, sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.75, 0.1, System.Drawing.Color.Black, 0))

                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.75, sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.625, 0.1, System.Drawing.Color.Black, 0))

                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.625, sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.625, 0.1, System.Drawing.Color.Black, 0))

                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.625, sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.75, 0.1, System.Drawing.Color.Black, 0))

                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.75, sngStartX + sngWidth * 0.75, sngStartY + sngHeight * 0.5, 0.1, System.Drawing.Color.Black, 0))

                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.75, sngStartY + sngHeight * 0.5, sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.25, 0.1, System.Drawing.Color.Black, 0))

                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.25, sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.375, 0.1, System.Drawing.Color.Black, 0))

                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.375, sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.375, 0.1, System.Drawing.Color.Black, 0))

                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.375, sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.25, 0.1, System.Drawing.Color.Black, 0))

                                oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.25, sngStartX + sngWidth * 0.25, sngStartY + sngHeight * 0.5, 0.1, System.Drawing.Color.Black, 0))
                                ' The layer is attached to the Wood Panel's own render container,
                                ' not to NxtWindow's, so it follows that panel.
                                oPieProtLine.oPC.AddLayer(oLayer)
                                Exit For
                            Next
                        End If
                    Next
                Else
                    ' This is the fallback for a window with no PedDoor sub-units. The panel count
                    ' comes from the parent window set's "Number of Panels Wide" question and
                    ' stays 0, so nothing is drawn, when there is no parent set or no such
                    ' question.
                    Dim iPanelCount As Integer = 0
                    If NxtWindow.ParentWindowset IsNot Nothing AndAlso Not NxtWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                        ' CInt rounds to the nearest integer with halves going to the even one, so
                        ' 2.5 panels becomes 2 and 3.5 becomes 4.
                        iPanelCount = CInt(NxtWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
                    End If
                    If iPanelCount > 0 Then
                        Dim oLayer As New Controls.RenderControl.Primes.LayerContainer(sDetailName)
                        Dim sngEndY As Single
                        Dim sngEndX As Single
                        ' Each panel gets an equal share of the window width; for example, a 90
                        ' wide window with 3 panels gives 30 per panel.
                        Dim sngPanelWidth As Single = NxtWindow.Width / iPanelCount

                        Dim sngPanelOffset As Single = sngPanelWidth * iDoorIndex
                        ' The box is inset 6 from the panel's left, right and top edges, and its
                        ' far edge sits at 0.375 of the whole window height. Worked example: a
                        ' window at (0, 0), 90 by 80, with 3 panels gives a box from (6, 6) to
                        ' (24, 30), so sngWidth is 18 and sngHeight is 24.
                        Dim sngStartX As Single = NxtWindow.StartX + sngPanelOffset + 6
                        Dim sngStartY As Single = NxtWindow.StartY + 6
                        sngEndX = NxtWindow.StartX + sngPanelOffset + sngPanelWidth - 6
                        sngEndY = NxtWindow.StartY + NxtWindow.Height * 0.375
                        Dim sngWidth As Single = sngEndX - sngStartX
                        Dim sngHeight As Single = sngEndY - sngStartY

                        ' The first four lines trace the box outline 0.5 inside its corners, which
                        ' the door branch does not draw. The centre line and arrow that follow
                        ' reuse the door branch's fractions against this box. In the worked
                        ' example, the centre line falls at x 15 and the arrow tips at (10.5, 18)
                        ' and (19.5, 18).
                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngEndX - 0.5, sngStartY + 0.5, sngStartX + 0.5, sngStartY + 0.5, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + 0.5, sngStartY + 0.5, sngStartX + 0.5, sngEndY - 0.5, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + 0.5, sngEndY - 0.5, sngEndX - 0.5, sngEndY - 0.5, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngEndX - 0.5, sngEndY - 0.5, sngEndX - 0.5, sngStartY + 0.5, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth / 2, sngStartY + 0.5, sngStartX + sngWidth / 2, sngEndY - 0.5, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.25, sngStartY + sngHeight * 0.5, sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.75, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.75, sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.625, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.625, sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.625, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.625, sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.75, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.75, sngStartX + sngWidth * 0.75, sngStartY + sngHeight * 0.5, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.75, sngStartY + sngHeight * 0.5, sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.25, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.25, sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.375, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.625, sngStartY + sngHeight * 0.375, sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.375, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.375, sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.25, 0.1, System.Drawing.Color.Black, 0))

                        oLayer.AddPrime(New Controls.RenderControl.Primes.DrawLine(sngStartX + sngWidth * 0.375, sngStartY + sngHeight * 0.25, sngStartX + sngWidth * 0.25, sngStartY + sngHeight * 0.5, 0.1, System.Drawing.Color.Black, 0))
                        ' With no panel sub-unit to hold it, the layer goes onto the window's own
                        ' render container.
                        NxtWindow.oPC.AddLayer(oLayer)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives each bottom window a "Top Down Section" layer. It gathers windows without bottom
    ''' mulls, sorts them by StartX, and lays a rectangle sBaseWidth deep for each one end to end,
    ''' starting at the leftmost StartX and at sYOffset. Each window's outline and the combined top
    ''' then go to DrawTopDownOperation. If any window is both CGImyQ and Inspire, the sub returns
    ''' before drawing anything.
    ''' </summary>
    Private Sub DrawOperationSection(ByVal oCommon As VSACommon, ByVal sBaseWidth As Single, ByVal sYOffset As Single)
        Dim bDrawOnTopOfOperation As Boolean = True
        Dim dAngle As Double
        Dim iIndex As Integer
        Dim oLine As LineSegment
        Dim arrSegLists() As SegmentList
        Dim oSeg As ISegment
        Dim oWindow As Window
        Dim sngX As Single
        Dim sngY As Single
        Dim oLayer As Controls.RenderControl.Primes.LayerContainer
        Dim oBottomWindows As WindowList
        Dim oSortedWindows As WindowList
        Dim sngMaxX As Single
        Dim sngMaxY As Single
        Dim sngMinX As Single
        Dim sngMinY As Single
        Dim sngHeight As Single
        Dim sngStartX As Single
        Dim sngStartY As Single
        Dim sngWidth As Single
        Dim bIsCGImyQ As Boolean
        Dim bIsInspire As Boolean
        Dim bInserted As Boolean
        Dim oRegion As Controls.RenderControl.Primes.DrawRegion

        If bDrawOnTopOfOperation Then
            'Collect the windows that sit on the bottom of the unit
            oBottomWindows = New WindowList
            ' sngX starts at the largest Single, so the first bottom window's StartX always
            ' replaces it; after the loop it holds the leftmost StartX, where the first rectangle
            ' is placed.
            sngX = Single.MaxValue
            For Each oWindow In oCommon.Windows
                bIsCGImyQ = CSSharedFunctions.CC_IsCGImyQ(oWindow)
                bIsInspire = CSSharedFunctions.CC_IsInspire(oWindow)
                ' One window that tests as both CGImyQ and Inspire stops the section for every
                ' window in the common, not just for itself.
                If bIsCGImyQ And bIsInspire Then
                    Exit Sub
                End If
                ' A window counts as a bottom window when it has no bottom mulls, whether the list
                ' is Nothing or empty.
                If oWindow.BottomMulls Is Nothing OrElse oWindow.BottomMulls.Count = 0 Then
                    sngX = Math.Min(sngX, oWindow.StartX)
                    oBottomWindows.Add(oWindow)
                End If
            Next

            'Sort the bottom windows from left to right
            oSortedWindows = New WindowList
            ' This is an insertion sort by StartX: each window goes before the first sorted window
            ' with a larger StartX, or at the end. The strict < keeps windows with equal StartX in
            ' their original order, so StartX values 50, 0, 50 sort to 0, 50, 50 with the two 50s
            ' in their first order.
            For Each oWindow In oBottomWindows
                bInserted = False
                For iIndex = 0 To oSortedWindows.Count - 1
                    If oWindow.StartX < oSortedWindows(iIndex).StartX Then
                        oSortedWindows.Insert(iIndex, oWindow)
                        bInserted = True
                        ' Leaving the loop right after Insert matters, because the insert shifts
                        ' the list this index loop is walking.
                        Exit For
                    End If
                Next
                If Not bInserted Then
                    oSortedWindows.Add(oWindow)
                End If
            Next
            ' The sorted order is copied back into oBottomWindows, which every later step indexes
            ' in step with arrSegLists.
            oBottomWindows.Clear()
            oBottomWindows.AddRange(oSortedWindows)
            oSortedWindows.Clear()

            'Build the section for each bottom window
            sngY = sYOffset
            ' There is one segment list per bottom window at the same index. With no bottom
            ' windows this gives an empty array, so every later loop is skipped and nothing is
            ' drawn.
            ReDim arrSegLists(oBottomWindows.Count - 1)
            For iIndex = 0 To oBottomWindows.Count - 1
                ' Each rectangle is built at the origin as the window's width by sBaseWidth. It is
                ' then shifted by -sBaseWidth in Y, rotated about the origin by dAngle, and moved
                ' to the running anchor (sngX, sngY).
                arrSegLists(iIndex) = DrawRectangleSegments(0, 0, oBottomWindows(iIndex).Width, sBaseWidth)
                arrSegLists(iIndex) = MoveSegmentList(0, -sBaseWidth, arrSegLists(iIndex))
                arrSegLists(iIndex) = RotateSegmentList(0, 0, dAngle, arrSegLists(iIndex))
                arrSegLists(iIndex) = MoveSegmentList(sngX - 0, sngY - 0, arrSegLists(iIndex))
                ' The end point of segment 1 of the placed list becomes the anchor for the next
                ' window, which chains the rectangles one after another. The list needs at least
                ' two segments, and if segment 1 is not a line, the anchor is left where it was.
                oSeg = arrSegLists(iIndex)(1)
                If oSeg.SegmentType = SegmentTypes.Line Then
                    oLine = CType(oSeg, LineSegment)
                    If oLine IsNot Nothing Then
                        sngX = oLine.EndX
                        sngY = oLine.EndY
                        If iIndex <> oBottomWindows.Count - 1 Then
                            ' The real gap between neighbouring windows is carried into the
                            ' section as the next StartX minus this EndX; for example, a window
                            ' ending at 36 followed by one starting at 37.5 adds 1.5 to the
                            ' anchor.
                            sngX += oBottomWindows(iIndex + 1).StartX - oBottomWindows(iIndex).EndX
                        End If
                    End If
                End If
                dAngle += 0
            Next

            'Find the overall extents of the section
            sngMinX = Single.MaxValue
            sngMinY = Single.MaxValue
            sngMaxX = Single.MinValue
            sngMaxY = Single.MinValue
            ' GetOAValues overwrites the four ByRef values for each list, so they are folded into
            ' the running minimum and maximum before the next call reuses them; the inverted
            ' starting extremes let the first list's box set them.
            For iIndex = 0 To UBound(arrSegLists)
                GetOAValues(arrSegLists(iIndex), sngStartX, sngStartY, sngWidth, sngHeight)
                If sngMinX > sngStartX Then
                    sngMinX = sngStartX
                End If
                If sngMinY > sngStartY Then
                    sngMinY = sngStartY
                End If
                If sngMaxX < sngStartX + sngWidth Then
                    sngMaxX = sngStartX + sngWidth
                End If
                If sngMaxY < sngStartY + sngHeight Then
                    sngMaxY = sngStartY + sngHeight
                End If
            Next
            ' sngStartY, the top of the combined box, is what each DrawTopDownOperation call
            ' receives, so every window is given the same Y.
            sngStartX = sngMinX
            sngStartY = sngMinY
            sngWidth = sngMaxX - sngMinX
            sngHeight = sngMaxY - sngMinY

            'Draw the section and the operation for each bottom window
            For iIndex = 0 To oBottomWindows.Count - 1
                ' Windows for which CC_IsComponentPartsOtherComponent is true keep their slot in
                ' the chain, so their neighbours stay in place, but they get no layer.
                If Not CSSharedFunctions.CC_IsComponentPartsOtherComponent(oBottomWindows(iIndex)) Then
                    oLayer = New Controls.RenderControl.Primes.LayerContainer("Top Down Section")
                    ' The outline becomes an unfilled region built from the list's line segments;
                    ' any non-line segment in the list is left out of the region.
                    oRegion = New Controls.RenderControl.Primes.DrawRegion(Controls.RenderControl.Primes.PrimeFill.None)
                    For Each oSeg In arrSegLists(iIndex)
                        If oSeg.SegmentType = SegmentTypes.Line Then
                            oLine = CType(oSeg, LineSegment)
                            oRegion.AddLine(oLine.StartX, oLine.StartY, oLine.EndX, oLine.EndY)
                        End If
                    Next
                    oLayer.AddPrime(oRegion)
                    ' DrawTopDownOperation adds to this same layer before it is attached, so the
                    ' outline and the operation end up in one layer on the window.
                    DrawTopDownOperation(oBottomWindows(iIndex), oLayer, sngStartY, sBaseWidth)
                    oBottomWindows(iIndex).oPC.AddLayer(oLayer)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Recomputes oPoint from its distance to pOrigin and an angle of Atan2(dy, dx) plus dRadians.
    ''' </summary>
    Private Function RotatePoint(ByVal pOrigin As Point, ByVal oPoint As Point, ByVal dRadians As Double) As Point
        ' Worked example: origin (0, 0), point (1, 0) and dRadians PI/2 give radius 1 and an angle
        ' of 0 that turns to PI/2, so the result is about (0, 1). A point on the origin has radius
        ' 0 and comes back as the origin whatever the angle.
        Dim dRadius As Double
        Dim dTheta As Double
        Dim pNewPoint As New Point
        'Determine our radius
        dRadius = Math.Sqrt(Math.Pow(pOrigin.X - oPoint.X, 2) + Math.Pow(pOrigin.Y - oPoint.Y, 2))
        'Find our initial angle
        dTheta = Math.Atan2(oPoint.Y - pOrigin.Y, oPoint.X - pOrigin.X)
        ' Atan2 gives 0 for 0, 0, when the point equals the origin. That radius is 0, so
        ' the result is the origin.
        If Double.IsNaN(dTheta) Then
            If dRadius = 0 Then
                dTheta = 0
            ElseIf oPoint.Y > pOrigin.Y Then
                dTheta = Math.PI / 2
            Else
                dTheta = (Math.PI + Math.PI / 2)
            End If
        End If
        'Adjust by our rotation amount
        dTheta = dTheta + dRadians
        'Find our new point
        pNewPoint.X = CSng(pOrigin.X + dRadius * Math.Cos(dTheta))
        ' The Double results are narrowed to Single with CSng, so the returned point carries
        ' Single precision.
        pNewPoint.Y = CSng(pOrigin.Y + dRadius * Math.Sin(dTheta))
        'Return our new point
        Return pNewPoint
    End Function

    ''' <summary>
    ''' Returns, through the ByRef arguments, the axis-aligned box around every segment in SegList.
    ''' Lines contribute both end points and arcs contribute the two corners from GetArcWidthHeight;
    ''' the smallest X and Y become the start, and the spread to the largest becomes width and
    ''' height. Worked example: lines (2, 3)-(5, 1) and (4, 7)-(1, 2) give start (1, 1), width 4 and
    ''' height 6. An empty list gives start (0, 0) and zero size.
    ''' </summary>
    Private Sub GetOAValues(ByVal SegList As SegmentList, ByRef sngStartX As Single, ByRef sngStartY As Single, ByRef sngWidth As Single, ByRef sngHeight As Single)
        Dim sngX1 As Single
        Dim sngY1 As Single
        Dim sngX2 As Single
        Dim sngY2 As Single
        Dim oLine As LineSegment
        Dim oArc As RadiusSegment
        Dim sngEndX As Single = 0
        Dim sngEndY As Single = 0
        Dim oRadBox As RadiusBox
        sngStartX = 0
        sngStartY = 0
        For Each oSeg As ISegment In SegList
            If oSeg.SegmentType = SegmentTypes.Line Then
                oLine = CType(oSeg, LineSegment)
                sngX1 = oLine.StartX
                sngY1 = oLine.StartY
                sngX2 = oLine.EndX
                sngY2 = oLine.EndY
            Else
                ' Any segment type other than Line is cast and handled as a RadiusSegment.
                oArc = CType(oSeg, RadiusSegment)

                oRadBox = GetArcWidthHeight(oArc.CenterX, oArc.CenterY, oArc.Radius, oArc.StartAngle, oArc.EndAngle)

                sngX1 = oRadBox.StartPoint.X
                sngY1 = oRadBox.StartPoint.Y
                sngX2 = oRadBox.EndPoint.X
                sngY2 = oRadBox.EndPoint.Y
            End If

            ' The starts are reset to 0 above and the ends begin at 0, so this test makes the
            ' first segment seed the box, instead of 0 being kept as a real bound.
            If sngStartX = 0 And sngStartY = 0 And sngEndX = 0 And sngEndY = 0 Then
                'This is a first pass, take the segment's start point as the sngStartX, sngStartY
                'and its end point as the sngEndX, sngEndY
                sngStartX = sngX1
                sngStartY = sngY1
                sngEndX = sngX2
                sngEndY = sngY2
            End If

            'Now, make sure that the Start and End X/Y values are the most inclusive
            If sngStartX > sngX1 Then
                sngStartX = sngX1
            End If

            If sngStartX > sngX2 Then
                sngStartX = sngX2
            End If

            If sngEndY < sngY1 Then
                sngEndY = sngY1
            End If

            If sngEndY < sngY2 Then
                sngEndY = sngY2
            End If

            If sngEndX < sngX1 Then
                sngEndX = sngX1
            End If

            If sngEndX < sngX2 Then
                sngEndX = sngX2
            End If

            If sngStartY > sngY1 Then
                sngStartY = sngY1
            End If

            If sngStartY > sngY2 Then
                sngStartY = sngY2
            End If
        Next

        'Assign our width/height values
        sngWidth = sngEndX - sngStartX
        sngHeight = sngEndY - sngStartY

    End Sub

    ''' <summary>
    ''' Finds the box around an arc with the given centre and radius that starts at StartAngle and
    ''' sweeps ArcAngle, in radians. It returns the minimum corner as StartPoint and the maximum
    ''' corner as EndPoint. For each side, it checks whether the arc passes that side's circle point
    ''' (PI for left, 0 for right, 3PI/2 for small Y, PI/2 for large Y) and uses the full radius if
    ''' so. Otherwise it projects the smaller of two angles worked out from the arc ends. Worked
    ''' example: centre (10, 10), radius 5, start 0 and sweep PI/2 give (10, 10) and (15, 15).
    ''' </summary>
    Private Function GetArcWidthHeight(ByVal CenterX As Single, ByVal CenterY As Single, ByVal Radius As Single, ByVal StartAngle As Double, ByVal ArcAngle As Double) As RadiusBox
        Dim EndAngle As Double
        Dim StartX As Double
        Dim EndX As Double
        Dim StartY As Double
        Dim EndY As Double

        ' A negative sweep is turned into the same arc drawn forwards; for example, start PI/2
        ' with sweep -PI/2 becomes start 0 with sweep PI/2.
        If ArcAngle < 0 Then
            StartAngle = StartAngle + ArcAngle 'This will bring start angle down one distance whether it's positive or negative
            ArcAngle = Math.Abs(ArcAngle)
        End If

        EndAngle = StartAngle + ArcAngle

        ' EndAngle is computed before this step. So start -PI/2 with sweep PI keeps EndAngle at
        ' PI/2 while StartAngle becomes 3PI/2, which gives a wrapped arc with StartAngle >
        ' EndAngle for the checks below.
        If StartAngle < 0 Then
            StartAngle = (2 * Math.PI) + StartAngle
        End If
        ' An end past a full turn is wrapped back by 2PI, except within one degree (PI/180) past
        ' it, where it is pinned to exactly 2PI; for example, start 3PI/2 with sweep PI ends at
        ' 5PI/2 and becomes PI/2.
        If EndAngle > (2 * Math.PI) Then
            If EndAngle > (2 * Math.PI) + (Math.PI / 180) Then
                EndAngle = EndAngle - (2 * Math.PI)
            Else
                EndAngle = 2 * Math.PI
            End If
        End If

        Dim oRB As RadiusBox
        Dim CompAngle As Double
        Dim TempAngle As Double
        Dim TempAngle2 As Double

        ' The arc reaches the leftmost point when PI lies between start and end. Otherwise the end
        ' nearer PI is used: start 0 and end PI/2 give distances PI and PI/2, so StartX = CenterX
        ' - Radius * Cos(PI/2) = CenterX.
        If StartAngle <= Math.PI And EndAngle >= Math.PI Then
            'The arc passes the Left of our circle
            StartX = CenterX - Radius
        Else
            'Get closest to the Left of our Circle
            TempAngle = Math.Abs(Math.PI - StartAngle)
            TempAngle2 = Math.Abs(Math.PI - EndAngle)
            If TempAngle < TempAngle2 Then
                CompAngle = TempAngle
            Else
                CompAngle = TempAngle2
            End If
            StartX = CenterX - Radius * Math.Cos(CompAngle)
        End If

        ' StartAngle >= EndAngle marks an arc that wrapped through 0, which contains the rightmost
        ' point. Otherwise each end is folded to its distance from 0, with angles above PI
        ' measured as 2PI minus the angle, and the smaller distance sets EndX; start 0 gives 0, so
        ' EndX = CenterX + Radius.
        If StartAngle >= EndAngle And EndAngle <= Math.PI / 2 Then
            'The arc passes the Right of our circle
            EndX = CenterX + Radius
        Else
            'Get closest to the Right of our Circle
            If StartAngle > Math.PI Then
                TempAngle = (2 * Math.PI) - StartAngle
            Else
                TempAngle = StartAngle
            End If
            If EndAngle > Math.PI Then
                TempAngle2 = (2 * Math.PI) - EndAngle
            Else
                TempAngle2 = EndAngle
            End If
            If TempAngle < TempAngle2 Then
                CompAngle = TempAngle
            Else
                CompAngle = TempAngle2
            End If
            EndX = CenterX + Radius * Math.Cos(CompAngle)
        End If

        ' The full radius is used when the arc starts at or before 3PI/2 and either ends after it
        ' or wraps past 2PI (EndAngle < StartAngle). Otherwise the smaller of the two angles
        ' worked out below sets StartY. For start 0 and end PI/2 these are PI/2 and PI, so StartY
        ' = CenterY - Radius * Cos(PI/2) = CenterY.
        If StartAngle <= Math.PI + Math.PI / 2 And (EndAngle > Math.PI + Math.PI / 2 Or EndAngle < StartAngle) Then

            'Getting on the point, so just use the Center Y - Radius
            StartY = CenterY - Radius
        Else
            'Closest to our radius point
            If StartAngle < Math.PI / 2 Then
                TempAngle = (Math.PI / 2) + StartAngle
            Else
                If StartAngle > (2 * Math.PI) - Math.PI / 2 Then
                    TempAngle = StartAngle - ((2 * Math.PI) - Math.PI / 2)
                Else
                    TempAngle = (2 * Math.PI) - (StartAngle - (Math.PI / 2))
                End If
            End If
            If EndAngle < Math.PI / 2 Then
                TempAngle2 = (Math.PI / 2) + EndAngle
            Else
                If EndAngle > (2 * Math.PI) - Math.PI / 2 Then
                    TempAngle2 = EndAngle - ((2 * Math.PI) - Math.PI / 2)
                Else
                    TempAngle2 = ((2 * Math.PI) - Math.PI / 2) - EndAngle
                End If
            End If
            If TempAngle < TempAngle2 Then
                CompAngle = TempAngle
            Else
                CompAngle = TempAngle2
            End If
            StartY = CenterY - Radius * Math.Cos(CompAngle)
        End If

        ' The arc is taken to pass PI/2 when it starts at or before PI/2 and ends at or after it.
        ' Otherwise each end's angle to PI/2 is measured, going forward through 2PI for ends at or
        ' above 3PI/2 (7PI/4 is 3PI/4 away), and the smaller angle sets EndY.
        If (StartAngle <= Math.PI / 2 Or (StartAngle > EndAngle And EndAngle <= Math.PI / 2)) And EndAngle >= Math.PI / 2 Then
            'The arc passes the bottom of our circle
            EndY = CenterY + Radius
        Else
            'Find closest distance from our starting angle to the bottom point at PI/2
            If StartAngle <= Math.PI / 2 Then
                TempAngle = (Math.PI / 2) - StartAngle
            Else
                'We basically reflect from 3PI/2
                If StartAngle >= Math.PI + Math.PI / 2 Then
                    TempAngle = (2 * Math.PI + Math.PI / 2) - StartAngle
                Else
                    TempAngle = StartAngle - (Math.PI / 2)
                End If
            End If

            If EndAngle <= Math.PI / 2 Then
                TempAngle2 = (Math.PI / 2) - EndAngle
            Else
                If EndAngle >= Math.PI + Math.PI / 2 Then
                    TempAngle2 = (2 * Math.PI + Math.PI / 2) - EndAngle
                Else
                    TempAngle2 = EndAngle - (Math.PI / 2)
                End If
            End If

            If TempAngle < TempAngle2 Then
                CompAngle = TempAngle
            Else
                CompAngle = TempAngle2
            End If

            EndY = CenterY + Radius * Math.Cos(CompAngle)
        End If

        'Assign the start and end points of our Radius Box
        Dim Point As WeltaRia.Point

        Point = New WeltaRia.Point()
        ' The corners are computed in Double and narrowed to Single here, each in a new Point.
        Point.X = CSng(StartX)
        Point.Y = CSng(StartY)
        oRB.StartPoint = Point
        Point = New WeltaRia.Point()
        Point.X = CSng(EndX)
        Point.Y = CSng(EndY)
        oRB.EndPoint = Point

        Return oRB
    End Function

    'Draws the Side 1 and Side 2 overall width dimension lines of the corner units.
    Protected Overrides Sub DrawMiscWindowDimensionLines(ByVal SourceWrap As WeltaRia.AVSAWrapping, ByVal SectionToDraw As WeltaRia.DrawingSection,
         ByVal DrawingSettings As NonCS_DrawingLogic.DimensionDrawingSettings, ByVal WidthDetailLines As System.Collections.Generic.List(Of NonCS_DrawingLogic.DrawDimensionClass),
         ByVal HeightDetailLines As System.Collections.Generic.List(Of NonCS_DrawingLogic.DrawDimensionClass), ByVal ExistingVerticaLines As System.Collections.Generic.List(Of NonCS_DrawingLogic.DrawDimensionClass),
            ByVal ExistingHorizontalLines As System.Collections.Generic.List(Of NonCS_DrawingLogic.DrawDimensionClass))
        ' Runs only when all of these hold: overall details are drawn with width or height shown,
        ' and the first window set is Standard in shape with no aligned mulls. Its configuration
        ' must be neither Standard nor MovingPanel, misc details must draw widths, and some set
        ' must have the Corner configuration. It then builds one side-width record per window set,
        ' merges records of sets sharing a StartY, and adds an "S1" and an "S2" width dimension
        ' for each group.
        Dim bCornerUnitExist As Boolean
        Dim MiscDrawingSettings As NonCS_DrawingLogic.DimensionDrawingDetail = DrawingSettings.OverallDetails
        Dim wsWindowSet As AWindowset
        Dim iCornerUnitSetPosition As Integer

        'Only draw if the settings says to draw.
        If Not MiscDrawingSettings.Draw Then
            Exit Sub
        End If

        'Make sure we are showing width or Height
        If Not MiscDrawingSettings.ShowWidth AndAlso Not MiscDrawingSettings.ShowHeight Then
            Exit Sub
        End If

        ' Only WindowSets(0) decides the shape, aligned-mull and configuration checks, so the
        ' result depends on the order of the sets.
        Dim wsAWindowSet As AWindowset = SourceWrap.WindowSets(0)
        'Only draw Left and Right Misc Dimensions for Standard CUK
        If wsAWindowSet.Shape <> WindowTypes.Standard Then
            Exit Sub
        End If

        If wsAWindowSet.HasAlignedWithMulls Then
            Exit Sub
        End If

        ' A Standard configuration skips everything below, so nothing is drawn for it.
        If wsAWindowSet.ProductConfiguration <> ProductConfigurations.Standard Then
            If wsAWindowSet.ProductConfiguration = ProductConfigurations.MovingPanel Then
                Exit Sub
            End If

            bCornerUnitExist = False
            If DrawingSettings.MiscDetails.Draw AndAlso DrawingSettings.MiscDetails.ShowWidth Then
                iCornerUnitSetPosition = 0
                ' This search only confirms that some window set has the Corner configuration, and
                ' it stops at the first one found.
                For wsWindowIndex As Integer = 0 To SourceWrap.WindowSets.Count - 1
                    wsWindowSet = SourceWrap.WindowSets(wsWindowIndex)
                    If wsWindowSet.ProductConfiguration = ProductConfigurations.Corner Then
                        iCornerUnitSetPosition = wsWindowIndex
                        bCornerUnitExist = True
                        'Capture only the first instance, so exit the loop.
                        Exit For
                    End If
                Next 'Index
                'OS-5819: Check if the corner window was found or not.
                If bCornerUnitExist = False Then
                    'Corner Window does not exist.
                    Exit Sub
                End If

                'OS-5274: Added this dictionary to group the corner units based on the StartY values of CUs. So that these dimentions should be drawn above the windows
                Dim dicGroupedCornerUnitSets As New Dictionary(Of Single, CornerUnitOverallDimensionLineDetailsCustom)
                ' strSide1 is set once, outside the window-set loop. The side named by the last
                ' corner window seen carries on to following windows and to later window sets,
                ' until another corner window with an answer changes it.
                Dim strSide1 As String = "Side 1"

                For Each wsNextWindowSet As AWindowset In SourceWrap.WindowSets
                    Dim oCOCustom As New CornerUnitOverallDimensionLineDetailsCustom

                    For Each iAwindow As AWindow In wsNextWindowSet.Windows
                        If iAwindow.ProductConfiguration = ProductConfigurations.Corner Then
                            Dim oDimension As Dimension = iAwindow.Dimensions.Item("Corner Unit Location")
                            If oDimension IsNot Nothing Then
                                If oDimension.CurrentAnswer IsNot Nothing Then
                                    If oDimension.CurrentAnswerBackendName <> strSide1 Then
                                        strSide1 = oDimension.CurrentAnswerBackendName
                                    End If
                                End If
                            End If
                        End If
                        ' Each window is placed on a side by the current strSide1, not by its own
                        ' position. Side 1 keeps the smallest StartX and Side 2 the largest EndX,
                        ' and each adds the window's width to that side's total. Any other answer
                        ' name adds to neither side, so two Side 1 windows 30 and 36 wide add 66
                        ' to Side1Width.
                        Select Case strSide1
                            Case "Side 1"
                                If iAwindow.StartX < oCOCustom.Side1StartX Then
                                    oCOCustom.Side1StartX = iAwindow.StartX
                                End If
                                oCOCustom.Side1Width += iAwindow.Width
                            Case "Side 2"
                                If iAwindow.EndX > oCOCustom.Side2EndX Then
                                    oCOCustom.Side2EndX = iAwindow.EndX
                                End If
                                oCOCustom.Side2Width += iAwindow.Width
                        End Select
                    Next

                    'find right mulls
                    Dim iCurrentSide As Integer = 1
                    ' Mulls are walked in collection order. Each mull before the first "Angled
                    ' Mull" adds its width to side 1, and each plain mull after it adds to side 2.
                    ' Every angled mull adds the corner frame offset from
                    ' Corner_ReturnOverallFrameOffsetOnCorner to both sides instead of its own
                    ' width. This side tracking is separate from strSide1.
                    For Each iMull As Mull In wsNextWindowSet.mulls
                        Dim iAngleTypeQuestion As ExtensibleMullQuestion = iMull.Questions.Item("Mull Angle Type")
                        If iAngleTypeQuestion IsNot Nothing AndAlso iAngleTypeQuestion.CurrentAnswerBackendName = "Angled Mull" Then
                            iCurrentSide = 2
                            Dim sngFrameOffset As Single = CSSharedFunctions.Corner_ReturnOverallFrameOffsetOnCorner(wsNextWindowSet)
                            oCOCustom.Side1Width += sngFrameOffset
                            oCOCustom.Side2Width += sngFrameOffset
                        Else
                            If iCurrentSide = 1 Then
                                oCOCustom.Side1Width += iMull.Width
                            Else
                                oCOCustom.Side2Width += iMull.Width
                            End If
                        End If
                    Next

                    ' Only the narrowest right mull is added, once, to whichever side strSide1
                    ' names after the window loop; for example, right mulls of 2 and 3.5 add 2.
                    If wsNextWindowSet.RightMulls IsNot Nothing AndAlso wsNextWindowSet.RightMulls.Count > 0 Then
                        Dim sngRightMullMinWidth As Single = Single.MaxValue
                        For Each iMull As Mull In wsNextWindowSet.RightMulls
                            If iMull.Width < sngRightMullMinWidth Then
                                sngRightMullMinWidth = iMull.Width
                            End If
                        Next
                        If sngRightMullMinWidth < Single.MaxValue Then
                            Select Case strSide1
                                Case "Side 1"
                                    oCOCustom.Side1Width += sngRightMullMinWidth
                                Case "Side 2"
                                    oCOCustom.Side2Width += sngRightMullMinWidth
                            End Select
                        End If
                    End If

                    ' Sets are grouped by their exact StartY as a Single key. A set whose StartY
                    ' is already present is folded into that record with Merge; otherwise its
                    ' record starts a new group.
                    If dicGroupedCornerUnitSets.ContainsKey(wsNextWindowSet.StartY) Then
                        dicGroupedCornerUnitSets.Item(wsNextWindowSet.StartY).Merge(oCOCustom)
                    Else
                        dicGroupedCornerUnitSets.Add(wsNextWindowSet.StartY, oCOCustom)
                    End If
                Next

                Dim strDisplayText As String = ""

                ' For each group, the S1 dimension runs from Side1StartX rightwards by Side1Width,
                ' and the S2 dimension ends at Side2EndX and runs back by Side2Width. Both are
                ' placed at 10000 minus the group's StartY, so StartY 48 gives 9952. The labels
                ' are "S1 - " or "S2 - " followed by the width from ConvertDistanceForDisplay.
                For Each item As KeyValuePair(Of Single, CornerUnitOverallDimensionLineDetailsCustom) In dicGroupedCornerUnitSets
                    strDisplayText = "S1 - " & ConvertDistanceForDisplay(item.Value.Side1Width, DrawingSettings)
                    AddDrawDimension(ExistingHorizontalLines, WidthDetailLines, item.Value.Side1StartX, item.Value.Side1StartX + item.Value.Side1Width, 10000 - item.Key,
                                                                            strDisplayText, DrawingSettings.OverallDetails.FontSize, DrawingSettings.OverallDetails.FontFamily,
                                                                            DrawingSettings.OverallDetails.Color)
                    strDisplayText = "S2 - " & ConvertDistanceForDisplay(item.Value.Side2Width, DrawingSettings)
                    AddDrawDimension(ExistingHorizontalLines, WidthDetailLines, item.Value.Side2EndX - item.Value.Side2Width, item.Value.Side2EndX, 10000 - item.Key,
                                                strDisplayText, DrawingSettings.OverallDetails.FontSize, DrawingSettings.OverallDetails.FontFamily,
                                                DrawingSettings.OverallDetails.Color)
                Next
            End If
        End If
    End Sub
#End Region

End Class
