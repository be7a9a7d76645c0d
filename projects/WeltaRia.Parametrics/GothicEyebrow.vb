' Draws a pointed arch window made of two equal-radius arcs meeting at an apex, as nested layers:
' outside frame, any additional detail insets, glass, and daylight opening. Each layer is appended
' to the caller's list as a render layer container. DrawMeLayers first derives the two arc centres
' from frame width, height, short side and radius. It then loops once per layer, shrinking the arc
' radius by the head offset and moving the sill and sides inward. The glass and daylight opening
' outlines are also stored in Glass objects held in the shared glass list and refilled on later
' calls; a double-hung operation adds a rectangular lower sash below the arch. DrawArrow builds
' the operation arrows, and a NaN in the daylight opening aborts the drawing with a trace of the
' formulas.
Imports System.Drawing
Imports System.Math
Imports System.Text

''' <summary>
''' Parametric shape for the pointed arch; all of its drawing is done in DrawMeLayers, with
''' DrawArrow as a helper.
''' </summary>
Public Class GothicEyebrow
    Inherits Parametric
    ''' <summary>
    ''' Layers are delivered by appending to oALLayers, not through the returned list. Frame Width,
    ''' Frame Height, Frame Radius, StartX and StartY must be present. The method throws when the
    ''' final daylight opening position, width or height is NaN.
    ''' </summary>
    Public Overrides Function DrawMeLayers(ByRef oALLayers As System.Collections.ArrayList) As System.Collections.ArrayList
        Dim outsideFrameW, outsideFrameH, outsideFrameSideH, outsideFrameR As Double
        Dim proportionType As String

        Dim proportionHeight As Double
        Dim angle1, angle2 As Double
        Dim bHasAdditionalDetail, bNeedToCreateGlass, bIsDOLayer As Boolean
        Dim sillOffset(), sideOffset(), headOffset() As Double
        Dim dOSillOffsetFromGlass(), dOSideOffsetFromGlass(), dOHeadOffsetFromGlass() As Double
        Dim layerCount As Integer
        Dim layerLocation As String
        ' diA raises the sill, diH shortens the arc radius, and additionalSideL and
        ' additionalSideR move the left and right sides inward, all for the layer being drawn.
        Dim diA, diH As Double
        Dim arcHeight As Double
        Dim xA, yA As Double
        Dim radiusArc As Double
        Dim sillL As Double
        Dim startY As Double
        Dim startX As Double
        Dim oLayerContainer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer
        Dim oDrawRegion As ZALDETIA.Controls.RenderControl.Primes.DrawRegion
        Dim oPrimeFill As ZALDETIA.Controls.RenderControl.Primes.PrimeFill
        Dim temp As Double
        Dim temp1 As Double

        Dim oGlass, dOGlass As Glass
        Dim dOStartX As Double
        Dim OpType As String
        ' distance1 holds the height of the right vertical side for the current layer, and
        ' distance2 holds the y of its sill.
        Dim distance1, distance2 As Double
        Dim sDebugInfo As New StringBuilder
        Dim sDebug As StringBuilder
        Dim tempHeight1 As Double

        'Create a holder for the debug info
        Dim s As New StringBuilder
        sDebug = New StringBuilder
        Dim additionalSideL, additionalSideR As Double
        Dim temp2 As Double

        'Make a new list that will contain the layers
        Dim oALNewLayers As New ArrayList

        'Check to see if another parametric has already created a glass object list. If not,
        'then create it if not, find out if it has objects in it.
        Dim bNewClientArea As Boolean
        ' bNewClientArea decides between two paths. Either new Glass objects are created and
        ' appended once the loop finishes, or the existing entries are refilled in place. For
        ' double hung, index 0 is the lower sash and index 1 the arch; otherwise index 0 is the
        ' arch.
        If glass Is Nothing Then
            glass = New GlassList
            bNewClientArea = True
        ElseIf glass.Count > 0 Then
            bNewClientArea = False
        Else
            bNewClientArea = True
        End If

        'Assign the values from the parameter grid to variables
        'to make them easier to use
        outsideFrameW = m_AL("Frame Width").f 'Overall width
        outsideFrameH = m_AL("Frame Height").f 'Overall height
        ' Frame Short Side is optional; without it the side height stays 0, so the arch rises from
        ' the sill with no vertical sides.
        If Not m_AL("Frame Short Side") Is Nothing Then
            outsideFrameSideH = m_AL("Frame Short Side").f 'SideHeight
        End If
        outsideFrameR = m_AL("Frame Radius").f 'Radius

        'Calculate angle1 and angle2
        angle1 = System.Math.Atan(outsideFrameW / 2 / (outsideFrameH - outsideFrameSideH))
        ' Asin of half the chord over the radius is half the angle the chord spans at the centre,
        ' so angle2 is the angle between the chord and a radius. With chord 2 and R=2 it is pi/2 -
        ' pi/6 = pi/3. A radius shorter than half the chord puts Asin outside its domain and
        ' yields NaN.
        angle2 = PI / 2 - Asin(Sqrt((outsideFrameW / 2) ^ 2 + (outsideFrameH - outsideFrameSideH) ^ 2) / 2 / outsideFrameR)

        ' Three traces are kept: sDebug for the angle and height formulas, sDebugInfo for the
        ' width formulas, and s for the sill start. Each is thrown only when its matching daylight
        ' value comes out NaN.
        sDebug.AppendLine(String.Format("Angle1 = System.Math.Atan((FrameW / 2) / (FrameH - FrameSide))= System.Math.Atan(({0} / 2) / ({1}- {2})) = {3}", outsideFrameW, outsideFrameH, outsideFrameSideH, angle1))
        sDebug.AppendLine(String.Format("Angle2 = System.Math.PI / 2 - System.Math.Asin((System.Math.Sqrt((FrameW / 2) ^ 2 + (FrameH - FrameSide) ^ 2) / 2) / FrameR) = System.Math.PI / 2 - System.Math.Asin((System.Math.Sqrt(({0} / 2) ^ 2 + ({1}- {2}) ^ 2) / 2) / {3})= {4}", outsideFrameW, outsideFrameH, outsideFrameSideH, outsideFrameR, angle2))

        sDebugInfo.AppendLine(String.Format("Angle1 = System.Math.Atan((FrameW / 2) / (FrameH - FrameSide))= System.Math.Atan(({0} / 2) / ({1}- {2})) = {3}", outsideFrameW, outsideFrameH, outsideFrameSideH, angle1))
        sDebugInfo.AppendLine(String.Format("Angle2 = System.Math.PI / 2 - System.Math.Asin((System.Math.Sqrt((FrameW / 2) ^ 2 + (FrameH - FrameSide) ^ 2) / 2) / FrameR) = System.Math.PI / 2 - System.Math.Asin((System.Math.Sqrt(({0} / 2) ^ 2 + ({1}- {2}) ^ 2) / 2) / {3})= {4}", outsideFrameW, outsideFrameH, outsideFrameSideH, outsideFrameR, angle2))

        ' xA is the horizontal distance of each arc centre from the middle, and startY - yA is the
        ' centres' y. In the example, angle2 - angle1 = pi/6, giving xA = 2 * 0.5 = 1 and yA =
        ' 1.732 - 2.732 = -1. The centres therefore sit at (startX+2, startY+1) and (startX,
        ' startY+1), level with the side tops.
        xA = outsideFrameR * Sin(angle2 - angle1)
        yA = outsideFrameR * Cos(angle2 - angle1) - outsideFrameH
        sDebug.AppendLine(String.Format("XA = FrameR * System.Math.Sin(Angle2 - Angle1)={0} * System.Math.Sin({1}- {2}) = {3}", outsideFrameR, angle2, angle1, xA))
        sDebug.AppendLine(String.Format("YA = FrameR * System.Math.Cos(Angle2 - Angle1) - FrameH={0} * System.Math.Cos({1}- {2}) - {3}={4}", outsideFrameR, angle2, angle1, outsideFrameH, yA))

        sDebugInfo.AppendLine(String.Format("XA = FrameR * System.Math.Sin(Angle2 - Angle1)={0} * System.Math.Sin({1}- {2}) = {3}", outsideFrameR, angle2, angle1, xA))
        sDebugInfo.AppendLine(String.Format("YA = FrameR * System.Math.Cos(Angle2 - Angle1) - FrameH={0} * System.Math.Cos({1}- {2}) - {3}={4}", outsideFrameR, angle2, angle1, outsideFrameH, yA))
        'Assign Universal Parameters
        startX = m_AL("StartX").f
        startY = m_AL("StartY").f

        If Not m_AL("Operation") Is Nothing Then
            OpType = m_AL("Operation").sB
        End If

        ' Any operation whose name contains "Hung" (case-sensitive) is normalised to "Double
        ' Hung". A missing Operation leaves OpType Nothing, and InStr then returns 0.
        If InStr(OpType, "Hung") > 0 Then
            OpType = "Double Hung"
            proportionHeight = m_AL("Proportion").f
            proportionType = m_AL("Proportion Type").sB
        End If

        'Initialize arrays
        ReDim sillOffset(1), sideOffset(1), headOffset(1)
        ReDim dOSillOffsetFromGlass(1), dOSideOffsetFromGlass(1), dOHeadOffsetFromGlass(1)
        If OpType = "Double Hung" Then
            'get glass parameters
            sillOffset(0) = m_AL("Glass Lower Sill Offset").f
            sideOffset(0) = m_AL("Glass Lower Side Offset").f
            headOffset(0) = m_AL("Glass Lower Head Offset").f
            ' When no Upper offsets exist, the generic Glass offsets serve the arch. The side
            ' offset is optional and stays 0 when absent.
            If Not m_AL("Glass Upper Sill Offset") Is Nothing Then
                sillOffset(1) = m_AL("Glass Upper Sill Offset").f
                sideOffset(1) = m_AL("Glass Upper Side Offset").f
                headOffset(1) = m_AL("Glass Upper Head Offset").f
            Else
                sillOffset(1) = m_AL("Glass Sill Offset").f
                If Not m_AL("Glass Side Offset") Is Nothing Then sideOffset(1) = m_AL("Glass Side Offset").f
                headOffset(1) = m_AL("Glass Head Offset").f
            End If

            'get dOSillOffsetFromGlass params
            dOSillOffsetFromGlass(0) = m_AL("Daylight Opening Lower Sill Offset from Glass").f
            dOSideOffsetFromGlass(0) = m_AL("Daylight Opening Lower Side Offset from Glass").f
            dOHeadOffsetFromGlass(0) = m_AL("Daylight Opening Lower Head Offset from Glass").f
            If Not m_AL("Daylight Opening Upper Sill Offset from Glass") Is Nothing Then
                dOSillOffsetFromGlass(1) = m_AL("Daylight Opening Upper Sill Offset from Glass").f
                dOSideOffsetFromGlass(1) = m_AL("Daylight Opening Upper Side Offset from Glass").f
                dOHeadOffsetFromGlass(1) = m_AL("Daylight Opening Upper Head Offset from Glass").f
            Else
                dOSillOffsetFromGlass(1) = m_AL("Daylight Opening Sill Offset from Glass").f
                If Not m_AL("Daylight Opening Side Offset from Glass") Is Nothing Then dOSideOffsetFromGlass(1) = m_AL("Daylight Opening Side Offset from Glass").f
                dOHeadOffsetFromGlass(1) = m_AL("Daylight Opening Head Offset from Glass").f
            End If
        Else
            'get glass parameters
            sillOffset(1) = m_AL("Glass Sill Offset").f
            If Not m_AL("Glass Side Offset") Is Nothing Then sideOffset(1) = m_AL("Glass Side Offset").f
            headOffset(1) = m_AL("Glass Head Offset").f

            'get dOSillOffsetFromGlass params
            dOSillOffsetFromGlass(1) = m_AL("Daylight Opening Sill Offset from Glass").f
            If Not m_AL("Daylight Opening Side Offset from Glass") Is Nothing Then dOSideOffsetFromGlass(1) = m_AL("Daylight Opening Side Offset from Glass").f
            dOHeadOffsetFromGlass(1) = m_AL("Daylight Opening Head Offset from Glass").f
        End If

        'Start looping through the layers
        bHasAdditionalDetail = True
        bNeedToCreateGlass = False
        bIsDOLayer = False
        If bNewClientArea Then
            dOGlass = New Glass
            If OpType = "Double Hung" Then
                oGlass = New Glass
            End If
        Else
            If OpType = "Double Hung" Then
                dOGlass = glass.Item(1)
                oGlass = glass.Item(0)
            Else
                dOGlass = glass.Item(0)

            End If
        End If
        ' Segments are cleared before regeneration so that reused Glass objects don't accumulate
        ' outlines from earlier calls.
        dOGlass.oPC.ClearPrimes()
        dOGlass.GlassSegments.Clear()
        dOGlass.DOSegments.Clear()
        If OpType = "Double Hung" Then
            oGlass.oPC.ClearPrimes()
            oGlass.GlassSegments.Clear()
            oGlass.DOSegments.Clear()
        End If
        layerCount = 0
        Do While bHasAdditionalDetail
            ' Layer 0 has no insets, so it traces the outside frame itself.
            If layerCount = 0 Then
                diA = 0
                additionalSideL = 0
                additionalSideR = 0
                diH = 0
            ElseIf Not IsNothing(m_AL("Additional Detail " & layerCount & " Sill Offset")) Then
                diA = m_AL("Additional Detail " & layerCount & " Sill Offset").f
                If Not IsNothing(m_AL("Additional Detail " & layerCount & " Side Offset")) Then
                    additionalSideL = m_AL("Additional Detail " & layerCount & " Side Offset").f
                    additionalSideR = m_AL("Additional Detail " & layerCount & " Side Offset").f
                Else
                    additionalSideL = additionalSideL
                    additionalSideR = additionalSideR
                End If
                diH = m_AL("Additional Detail " & layerCount & " Head Offset").f
            Else
                ' The first pass after the last detail is the glass layer. In double hung, the
                ' arched glass starts above the lower sash: for example, lower sill 1 + proportion
                ' 30 + lower head 2 + upper sill 1 gives diA 34.
                If Not bNeedToCreateGlass Then
                    If OpType = "Double Hung" Then
                        'Check to see if the window is double hung, just add the proportion
                        'and the various offsets between the sash.
                        diA = sillOffset(0) + proportionHeight + headOffset(0) + sillOffset(1)
                    Else
                        diA = sillOffset(1)
                    End If
                    additionalSideL = sideOffset(1)
                    additionalSideR = sideOffset(1)
                    diH = headOffset(1)
                    bNeedToCreateGlass = True
                Else
                    ' The second pass adds the daylight opening offsets on top of the glass
                    ' offsets and marks the layer as the daylight opening.
                    If OpType = "Double Hung" Then
                        'Check to see if the window is double hung, just add the proportion
                        'and the various offsets between the sash.
                        diA = sillOffset(0) + proportionHeight + headOffset(0) + sillOffset(1) + dOSillOffsetFromGlass(1)
                    Else
                        diA = sillOffset(1) + dOSillOffsetFromGlass(1)
                    End If
                    additionalSideL = sideOffset(1) + dOSideOffsetFromGlass(1)
                    additionalSideR = sideOffset(1) + dOSideOffsetFromGlass(1)
                    diH = headOffset(1) + dOHeadOffsetFromGlass(1)
                    bIsDOLayer = True
                End If
            End If

            'Assign Corresponding Primefill
            If bIsDOLayer Then
                oPrimeFill = ZALDETIA.Controls.RenderControl.Primes.PrimeFill.BackSlash
            Else
                oPrimeFill = ZALDETIA.Controls.RenderControl.Primes.PrimeFill.None
            End If
            oDrawRegion = New ZALDETIA.Controls.RenderControl.Primes.DrawRegion(oPrimeFill)

            'Calculate Vertical Line on certain layer
            temp = Sqrt((outsideFrameR - diH) ^ 2 - (xA + outsideFrameW / 2 - additionalSideL) ^ 2) - yA - diA

            sDebugInfo.AppendLine(String.Format("LSideL = System.Math.Sqrt((FrameR - HeadO) ^ 2 - (XA + FrameW / 2 - LSideO) ^ 2) - YA - SillO =  System.Math.Sqrt(({0} - {1}) ^ 2 - ({2}+ {3}/ 2 - {4}) ^ 2) - {5}- {6} = {7}", outsideFrameR, diH, xA, outsideFrameW, additionalSideL, yA, diA, temp))
            ' distance1 is the same height for the right side, using additionalSideR.
            distance1 = Sqrt((outsideFrameR - diH) ^ 2 - (xA + outsideFrameW / 2 - additionalSideR) ^ 2) - yA - diA
            sDebugInfo.AppendLine(String.Format("RSideL = System.Math.Sqrt((FrameR - HeadO) ^ 2 - (XA + FrameW / 2 - RSideO) ^ 2) - YA - SillO = System.Math.Sqrt(({0} - {1}) ^ 2 - ({2}+ {3} / 2 - {4}) ^ 2) - {5} - {6} = {7}", outsideFrameR, diH, xA, outsideFrameW, additionalSideL, yA, diA, temp))

            ' distance2 is the sill y of this layer.
            distance2 = startY + diA
            s.AppendLine(String.Format("TempStartY = StartY + SillO = {0}+{1}", startY, diA))
            ' sillL first holds the left half of the sill width. With a vertical side it is half
            ' the width less the side inset: 2/2 - 0 = 1 in the example.
            If temp > 0 Then
                sillL = outsideFrameW / 2 - additionalSideL
                sDebugInfo.AppendLine(String.Format("SillL = FrameW / 2 - LSideO={0} / 2 - {1} = {2}", outsideFrameW, additionalSideL, sillL))
            Else
                ' With no vertical side, the sill meets the arc directly. The root is the
                ' horizontal reach from the right-of-middle centre at sill height, and subtracting
                ' xA leaves the half width from the middle.
                sillL = Sqrt((outsideFrameR - diH) ^ 2 - (yA + diA) ^ 2) - xA

                sDebugInfo.AppendLine(String.Format("SillL = System.Math.Sqrt((FrameR - HeadO) ^ 2 - (YA + SillO) ^ 2) - XA = System.Math.Sqrt(({0} - {1}) ^ 2 - ({2}+ {3}) ^ 2) - {4}= {5}", outsideFrameR, diH, yA, diA, xA, sillL))
            End If

            ' dOStartX is the sill's left end: the middle less the left half width.
            dOStartX = startX + outsideFrameW / 2 - sillL

            ' The right half is added the same way, so after this sillL is the full sill width: 1
            ' + 1 - 0 = 2 in the example.
            If distance1 > 0 Then
                temp1 = sillL + outsideFrameW / 2 - additionalSideR
                sDebugInfo.AppendLine(String.Format("SillL = SillL + FrameW / 2 - RSideO={0} + {1} / 2 - {2}={3}", sillL, outsideFrameW, additionalSideR, temp1))
                sillL = temp1
            Else
                temp2 = sillL + Sqrt((outsideFrameR - diH) ^ 2 - (yA + diA) ^ 2) - xA
                sDebugInfo.AppendLine(String.Format("SillL = SillL + System.Math.Sqrt((FrameR - HeadO) ^ 2 - (YA + SillO) ^ 2) - XA = {0} + System.Math.Sqrt(({1}- {2}) ^ 2 - ({3} + {4}) ^ 2) - {5}= {6}", sillL, outsideFrameR, diH, yA, diA, xA, temp2))

                sillL = temp2
            End If

            ' angle1 becomes the start angle of the left-centred arc at the top of the right side.
            ' In the example it is atan((-1 + 0 + 1) / (1 + 1)) = 0.
            If distance1 > 0 Then
                angle1 = Atan((yA + diA + distance1) / (xA + sillL / 2))
            Else
                angle1 = Atan((yA + diA) / (xA + sillL / 2))
            End If

            ' arcHeight is the angle of the apex seen from a centre, with the apex over the middle
            ' at xA across: atan(1.732/1) = pi/3 in the example.
            arcHeight = Atan(Sqrt((outsideFrameR - diH) ^ 2 - xA ^ 2) / xA)

            ' angle2 mirrors arcHeight for the right-of-middle centre: pi - pi/3 = 2pi/3.
            angle2 = PI - arcHeight

            ' radiusArc is the end angle of the right-of-middle arc, mirroring angle1: pi - 0 =
            ' pi.
            radiusArc = PI - angle1
            ' tempHeight1 is the apex height above this layer's sill: 1.732 + 1 - 0 = 2.732 in the
            ' example, which is the frame height.
            tempHeight1 = Sqrt((outsideFrameR - diH) ^ 2 - xA ^ 2) - yA - diA
            sDebug.AppendLine(String.Format("TempHeight = System.Math.Sqrt((FrameR - HeadO) ^ 2 - XA ^ 2) - YA - SillO=System.Math.Sqrt(({0} - {1}) ^ 2 - {2} ^ 2) - {3} - {4} = {5}", outsideFrameR, diH, xA, yA, diA, tempHeight1))

            'If not create the layer with arc lines
            If bIsDOLayer Then
                Select Case OpType
                    Case "Double Hung"
                        'Put the daylight opening for the lower sash
                        oGlass.DOStartX = startX + sideOffset(0) + dOSideOffsetFromGlass(0)
                        oGlass.DOStartY = startY + sillOffset(0) + dOSillOffsetFromGlass(0)
                        oGlass.DOWidth = outsideFrameW - 2 * sideOffset(0) - 2 * dOSideOffsetFromGlass(0)
                        oGlass.DOHeight = proportionHeight - dOSillOffsetFromGlass(0) - dOHeadOffsetFromGlass(0)
                        ' The rectangle is closed as four segments: up the left side, across the
                        ' top, down the right side, and back along the sill.
                        oGlass.DOSegments.AddLineSegment(oGlass.DOStartX, oGlass.DOStartY, oGlass.DOStartX, oGlass.DOStartY + oGlass.DOHeight)
                        oGlass.DOSegments.AddLineSegment(oGlass.DOStartX, oGlass.DOStartY + oGlass.DOHeight, oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY + oGlass.DOHeight)
                        oGlass.DOSegments.AddLineSegment(oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY + oGlass.DOHeight, oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY)
                        oGlass.DOSegments.AddLineSegment(oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY, oGlass.DOStartX, oGlass.DOStartY)
                End Select
                ' The arch daylight box is the sill's left end and width with the apex height, so
                ' it is a bounding box rather than the arch outline.
                dOGlass.DOStartX = dOStartX
                dOGlass.DOStartY = distance2
                s.AppendLine(String.Format("TempStartY = {0}", distance2))
                dOGlass.DOWidth = sillL
                sDebugInfo.AppendLine(String.Format("SillL={0}", sillL))
                Select Case OpType
                    Case "Double Hung"
                        dOGlass.DOHeight = tempHeight1
                    Case Else
                        dOGlass.DOHeight = tempHeight1
                        sDebug.AppendLine(String.Format("TempHeight={0}", tempHeight1))

                End Select

            ElseIf bNeedToCreateGlass Then
                'Create the Single Hung Window Glass
                Select Case OpType
                    ' On the glass pass the lower sash glass rectangle is inset only at the sides,
                    ' and is as tall as the proportion.
                    Case "Double Hung"
                        'Creating lower glass info.
                        oGlass.StartX = startX + sideOffset(0)
                        oGlass.StartY = startY + sillOffset(0)
                        oGlass.Width = outsideFrameW - 2 * sideOffset(0)
                        oGlass.Height = proportionHeight
                        oGlass.GlassSegments.AddLineSegment(oGlass.StartX, oGlass.StartY, oGlass.StartX, oGlass.StartY + oGlass.Height)
                        oGlass.GlassSegments.AddLineSegment(oGlass.StartX, oGlass.StartY + oGlass.Height, oGlass.StartX + oGlass.Width, oGlass.StartY + oGlass.Height)
                        oGlass.GlassSegments.AddLineSegment(oGlass.StartX + oGlass.Width, oGlass.StartY + oGlass.Height, oGlass.StartX + oGlass.Width, oGlass.StartY)
                        oGlass.GlassSegments.AddLineSegment(oGlass.StartX + oGlass.Width, oGlass.StartY, oGlass.StartX, oGlass.StartY)
                End Select
                'Creating the arched glass that is visible
                dOGlass.StartX = dOStartX
                ' The arched glass gets the same bounding box as its layer's sill and apex.
                dOGlass.StartY = distance2
                dOGlass.Width = sillL
                Select Case OpType
                    Case "Double Hung"
                        dOGlass.Height = tempHeight1
                    Case Else
                        dOGlass.Height = tempHeight1
                End Select
            End If
            'Drawing Vertical Line
            If temp > 0 Then
                ' The left side is drawn only when it has positive height. Each piece is drawn
                ' into the layer and also recorded as glass or daylight outline on those passes.
                oDrawRegion.AddLine(dOStartX, distance2, dOStartX, distance2 + temp)
                If bIsDOLayer Then
                    dOGlass.DOSegments.AddLineSegment(dOStartX, distance2, dOStartX, distance2 + temp)
                ElseIf bNeedToCreateGlass Then
                    dOGlass.GlassSegments.AddLineSegment(dOStartX, distance2, dOStartX, distance2 + temp)
                End If
            End If

            'Drawing the Arcs
            oDrawRegion.AddArc(startX + outsideFrameW / 2 + xA, startY - yA, outsideFrameR - diH, angle2, radiusArc - angle2)
            If bIsDOLayer Then
                dOGlass.DOSegments.AddRadiusSegment(outsideFrameR - diH, startX + outsideFrameW / 2 + xA, startY - yA, angle2, radiusArc - angle2)
            ElseIf bNeedToCreateGlass Then
                dOGlass.GlassSegments.AddRadiusSegment(outsideFrameR - diH, startX + outsideFrameW / 2 + xA, startY - yA, angle2, radiusArc - angle2)
            End If

            'Drawing the other arc
            oDrawRegion.AddArc(startX + outsideFrameW / 2 - xA, startY - yA, outsideFrameR - diH, angle1, arcHeight - angle1)
            ' The arc just drawn is centred left of the middle and sweeps from angle1 to
            ' arcHeight, forming the right flank. In the example that is 0 to 60 degrees, from the
            ' right side top up to the apex.
            If bIsDOLayer Then
                dOGlass.DOSegments.AddRadiusSegment(outsideFrameR - diH, startX + outsideFrameW / 2 - xA, startY - yA, angle1, arcHeight - angle1)
            ElseIf bNeedToCreateGlass Then
                dOGlass.GlassSegments.AddRadiusSegment(outsideFrameR - diH, startX + outsideFrameW / 2 - xA, startY - yA, angle1, arcHeight - angle1)
            End If
            ' The right side runs from its top down to the sill, so the outline continues around
            ' the shape.
            If distance1 > 0 Then

                oDrawRegion.AddLine(dOStartX + sillL, distance2 + distance1, dOStartX + sillL, distance2)
                If bIsDOLayer Then
                    dOGlass.DOSegments.AddLineSegment(dOStartX + sillL, distance2 + distance1, dOStartX + sillL, distance2)
                ElseIf bNeedToCreateGlass Then
                    dOGlass.GlassSegments.AddLineSegment(dOStartX + sillL, distance2 + distance1, dOStartX + sillL, distance2)
                End If
            End If

            'Drawing the sill line
            oDrawRegion.AddLine(dOStartX + sillL, distance2, dOStartX, distance2)
            ' The sill line runs right to left, back to the left side's foot, and closes the
            ' outline.
            If bIsDOLayer Then
                dOGlass.DOSegments.AddLineSegment(dOStartX + sillL, distance2, dOStartX, distance2)
            ElseIf bNeedToCreateGlass Then
                dOGlass.GlassSegments.AddLineSegment(dOStartX + sillL, distance2, dOStartX, distance2)
            End If

            ' The layer name depends on the pass: frame, detail, glass or daylight opening.
            If layerCount = 0 Then
                layerLocation = "Outside Frame"
            Else
                If bNeedToCreateGlass Then
                    If bIsDOLayer Then
                        layerLocation = "Daylight Opening"
                    Else
                        layerLocation = "Glass"
                    End If
                Else
                    layerLocation = "Additional Detail"
                End If
            End If

            oLayerContainer = New ZALDETIA.Controls.RenderControl.Primes.LayerContainer(layerLocation)
            oLayerContainer.AddPrime(oDrawRegion)

            'drawing cover sheet
            If OpType = "Double Hung" Then
                ' For double hung, the lower sash rectangle recorded on oGlass is redrawn into the
                ' same container. It is hatched on the daylight opening pass and plain on the
                ' glass pass; both run after that pass has filled the segments.
                If bIsDOLayer Then
                    oDrawRegion = New ZALDETIA.Controls.RenderControl.Primes.DrawRegion(ZALDETIA.Controls.RenderControl.Primes.PrimeFill.BackSlash)
                    For Each line As LineSegment In oGlass.DOSegments
                        oDrawRegion.AddLine(line.StartX, line.StartY, line.EndX, line.EndY)
                    Next
                    oLayerContainer.AddPrime(oDrawRegion)
                ElseIf bNeedToCreateGlass Then
                    oDrawRegion = New ZALDETIA.Controls.RenderControl.Primes.DrawRegion(ZALDETIA.Controls.RenderControl.Primes.PrimeFill.None)
                    For Each line As LineSegment In oGlass.GlassSegments
                        oDrawRegion.AddLine(line.StartX, line.StartY, line.EndX, line.EndY)
                    Next
                    oLayerContainer.AddPrime(oDrawRegion)
                End If
                ' When a further detail type follows, a white line is drawn across the top of the
                ' lower sash daylight opening. distance2 is reused here and recomputed on the next
                ' pass.
                If Not IsNothing(m_AL("Additional Detail " & layerCount + 1 & " Type")) Then
                    distance2 = startY + sillOffset(0) + proportionHeight - dOHeadOffsetFromGlass(0)
                    oLayerContainer.AddPrime(New ZALDETIA.Controls.RenderControl.Primes.DrawLine(dOStartX, distance2, dOStartX + sillL, distance2, 0, Color.White, 0))
                End If
            End If
            oALLayers.Add(oLayerContainer)

            layerCount = layerCount + 1
            ' The loop ends after the daylight opening pass. New Glass objects are appended lower
            ' sash first, so the indexes read back at the next call match.
            If bIsDOLayer Then
                bHasAdditionalDetail = False
                If bNewClientArea Then
                    If OpType = "Double Hung" Then
                        glass.Add(oGlass)
                    End If
                    glass.Add(dOGlass)
                End If
            End If
        Loop

        'Create the operation arrows
        If Not m_AL("Up Operation") Is Nothing Then
            ' The up arrow is placed in the lower sash daylight opening, held in oGlass.
            Dim UpOperation1 As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Arrow")
            UpOperation1.AddPrime(DrawArrow(ZALDETIA.Controls.RenderControl.Primes.PrimeFill.HorizontalBrick, oGlass.DOStartX, oGlass.DOStartY, oGlass.DOWidth, oGlass.DOHeight, "Up"))
            oALLayers.Add(UpOperation1)
        End If

        ' The down arrow is placed in the arch daylight opening.
        If Not m_AL("Down Operation") Is Nothing Then
            Dim DownOperation1 As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Arrow")
            DownOperation1.AddPrime(DrawArrow(ZALDETIA.Controls.RenderControl.Primes.PrimeFill.HorizontalBrick, dOGlass.DOStartX, dOGlass.DOStartY, dOGlass.DOWidth, dOGlass.DOHeight, "Down"))
            oALLayers.Add(DownOperation1)
        End If


        'Drawing Operation Layer
        Dim x(), y() As Double
        Dim oLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer
        ' Unset points stay 0, which the later x(0) > 0 test uses to skip the operation layer.
        ReDim x(2), y(2)
        If OpType <> "Double Hung" Then
            ' These values are the last loop pass, the daylight opening. For "L", a chevron runs
            ' from the right sill end to the left side's midpoint and then to the top of the right
            ' side.
            If InStr(OpType, "L") > 0 Then
                x(0) = CSng(dOStartX + sillL)
                y(0) = CSng(distance2)
                x(1) = CSng(dOStartX)
                y(1) = CSng(distance2 + temp / 2)
                x(2) = CSng(dOStartX + sillL)
                y(2) = CSng(distance2 + distance1)
            ElseIf InStr(OpType, "R") > 0 Then
                x(0) = CSng(dOStartX)
                y(0) = CSng(distance2)
                x(1) = CSng(dOStartX + sillL)
                y(1) = CSng(distance2 + distance1 / 2)
                x(2) = CSng(dOStartX)
                y(2) = CSng(distance2 + temp)
            ElseIf InStr(OpType, "H") > 0 Then

            End If
        End If


        ' The operation lines are drawn only when a point was set. This excludes double hung, "H"
        ' and unmatched operations, and also any layout whose first x is at or left of 0.
        If x(0) > 0 Then
            oLayer = New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Operation")
            oLayer.AddPrime(New ZALDETIA.Controls.RenderControl.Primes.DrawLine(x(0), y(0), x(1), y(1), 0, Color.White, 1))

            oLayer.AddPrime(New ZALDETIA.Controls.RenderControl.Primes.DrawLine(x(1), y(1), x(2), y(2), 0, Color.White, 1))
            oALLayers.Add(oLayer)
        End If


        'Handle the error that you have set up
        Dim sErrors As New StringBuilder
        ' NaN here comes from a square root of a negative number or an Asin out of range, which
        ' happens when offsets exceed the available radius or the radius is too short for the
        ' frame.
        If Single.IsNaN(dOGlass.DOStartY) Then
            sErrors.AppendLine(s.ToString)
        End If


        If Single.IsNaN(dOGlass.DOWidth) Then
            sErrors.AppendLine(sDebugInfo.ToString)
        End If

        If Single.IsNaN(dOGlass.DOHeight) Then
            sErrors.AppendLine(sDebug.ToString)
        End If

        ' All applicable traces are thrown together under a "Log=" header.
        If sErrors.Length > 0 Then
            sErrors.Insert(0, String.Format("Log={0}", vbCrLf))
            Throw New Exception(sErrors.ToString)
        End If



        'Return the list of layers
        Return oALNewLayers
    End Function
    ''' <summary>
    ''' Returns a closed seven-segment arrow outline, centred in the given rectangle with the given
    ''' fill, and pointing the way Direction names.
    ''' </summary>
    Private Function DrawArrow(ByVal oFill As ZALDETIA.Controls.RenderControl.Primes.PrimeFill, ByVal DOStartX As Double, ByVal DOStartY As Double, ByVal DOWidth As Double, ByVal DOHeight As Double, ByVal Direction As String) As ZALDETIA.Controls.RenderControl.Primes.DrawRegion
        'arrow dimensions for left and right
        Dim a, b, x, y As Double
        Dim oDrawRegion As New ZALDETIA.Controls.RenderControl.Primes.DrawRegion(oFill)

        ' "L" and "R" match case-sensitively and are tested first, so "Up" and "Down" fall through
        ' to the vertical sizing. For horizontal arrows, b is the length at a third of the width.
        ' a is two thirds of b, capped at a third of the height, with b then reset to 1.5a. For
        ' example, width 90 and height 30 give b 30 and a 20, capped to a 10 and b 15.
        If InStr(Direction, "L") > 0 Or InStr(Direction, "R") > 0 Then
            b = DOWidth * (1 / 3)
            a = b * 2 / 3
            If a >= DOHeight * (1 / 3) Then
                a = DOHeight * (1 / 3)
                b = a * 3 / 2
            End If
            x = DOStartX + (DOWidth - b) / 2
            y = DOStartY + DOHeight / 2
        Else
            'arrow dimensions for up and down
            a = DOHeight * (1 / 3)
            b = a * 2 / 3
            ' For vertical arrows, a is the length at a third of the height and b the width at two
            ' thirds of a. When b reaches a third of the width, b is capped and a becomes 1.5b:
            ' for example, height 90 and width 30 give a 30 and b 20, capped to b 10 and a 15.
            If b >= DOWidth * (1 / 3) Then
                b = DOWidth * (1 / 3)
                a = b * 3 / 2
            End If
            ' x centres the arrow across, and y is its bottom for vertical arrows or its centre
            ' line for horizontal ones.
            x = DOStartX + (DOWidth - b) / 2
            y = DOStartY + (DOHeight - a) / 2
        End If

        ' The left arrow has its tip at x, a head b/3 long and 2b/3 tall, and a shaft b/3 thick
        ' running to x + b.
        If InStr(Direction, "L") > 0 Then
            oDrawRegion.AddLine(x, y, x + b / 3, y + b / 3)
            oDrawRegion.AddLine(x + b / 3, y + b / 3, x + b / 3, y + b / 6)
            oDrawRegion.AddLine(x + b / 3, y + b / 6, x + b, y + b / 6)
            oDrawRegion.AddLine(x + b, y + b / 6, x + b, y - b / 6)
            oDrawRegion.AddLine(x + b, y - b / 6, x + b / 3, y - b / 6)
            oDrawRegion.AddLine(x + b / 3, y - b / 6, x + b / 3, y - b / 3)
            oDrawRegion.AddLine(x + b / 3, y - b / 3, x, y)
        ElseIf InStr(Direction, "R") > 0 Then
            ' The right arrow starts at the shaft's left end, and its head occupies the last third
            ' of b, with the tip at x + b.
            oDrawRegion.AddLine(x, y - b / 6, x, y + b / 6)
            oDrawRegion.AddLine(x, y + b / 6, x + b * 2 / 3, y + b / 6)
            oDrawRegion.AddLine(x + b * 2 / 3, y + b / 6, x + b * 2 / 3, y + b / 3)
            oDrawRegion.AddLine(x + b * 2 / 3, y + b / 3, x + b, y)
            oDrawRegion.AddLine(x + b, y, x + b * 2 / 3, y - b / 3)
            oDrawRegion.AddLine(x + b * 2 / 3, y - b / 3, x + b * 2 / 3, y - b / 6)
            oDrawRegion.AddLine(x + b * 2 / 3, y - b / 6, x, y - b / 6)
        ElseIf InStr(Direction, "Up", CompareMethod.Text) > 0 Then
            ' The up arrow has its tip at the top centre (y + a), a head of height a/3, and a
            ' shaft inset a/6 from each side, down to y.
            oDrawRegion.AddLine(x + b / 2, y + a, x + b, y + a - a / 3)
            oDrawRegion.AddLine(x + b, y + a - a / 3, x + b - a / 6, y + a - a / 3)
            oDrawRegion.AddLine(x + b - a / 6, y + a - a / 3, x + b - a / 6, y)
            oDrawRegion.AddLine(x + b - a / 6, y, x + a / 6, y)
            oDrawRegion.AddLine(x + a / 6, y, x + a / 6, y + a * 2 / 3)
            oDrawRegion.AddLine(x + a / 6, y + a * 2 / 3, x, y + a * 2 / 3)
            oDrawRegion.AddLine(x, y + a * 2 / 3, x + b / 2, y + a)
        ElseIf InStr(Direction, "D", CompareMethod.Text) > 0 Then
            ' The down arrow mirrors it, with the tip at the bottom centre y and the shaft rising
            ' to y + a.
            oDrawRegion.AddLine(x + b / 2, y, x + b, y + a - a * 2 / 3)
            oDrawRegion.AddLine(x + b, y + a - a * 2 / 3, x + b - a / 6, y + a - a * 2 / 3)
            oDrawRegion.AddLine(x + b - a / 6, y + a - a * 2 / 3, x + b - a / 6, y + a)
            oDrawRegion.AddLine(x + b - a / 6, y + a, x + a / 6, y + a)
            oDrawRegion.AddLine(x + a / 6, y + a, x + a / 6, y + a - a * 2 / 3)
            oDrawRegion.AddLine(x + a / 6, y + a - a * 2 / 3, x, y + a - a * 2 / 3)
            oDrawRegion.AddLine(x, y + a - a * 2 / 3, x + b / 2, y)
        End If

        Return oDrawRegion
    End Function

End Class
