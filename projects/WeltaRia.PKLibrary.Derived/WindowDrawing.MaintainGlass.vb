' Builds the rectangular glass and daylight-opening outlines of a sash, draws small round "E" and
' "W" badges on glass that qualifies, and adjusts dimension settings and dimension lines for bow
' and bay walls. MaintainGlass resets a Glass and rebuilds its two segment lists. AddEgressLabels
' and AddWOCDLabels then read DOSegments, offset them by 1, and take an anchor point from the last
' segment or from an arc crossing 7π/4. IsGlassEgress and IsGlassWOCD share the same per-sash
' rules and differ only in their final whole-window check. DrawNewBayBowDimensionLines walks each
' wall's units in order and carries a running edge angle from one unit to the next.
Option Strict Off
Option Explicit On

Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Controls.RenderControl.Primes
Imports ZALDETIA.DataCacheInterface
Imports ZALDETIA.DataCacheInterface.Interface
Imports WeltaRia
Imports ZALDETIA.ProductDatabaseInterface

Imports System.Drawing

Imports CommonLibrary.ReferenceConstants
Imports CommonLibrary.StringConstants

Imports NonCS_DrawingLogic
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers

Partial Public Class WindowDrawing
	Inherits GeneratedScript_Drawing

#Region " "
	''' <summary>
	''' Resets and refills the Glass in place, so calling it again for the same Glass replaces its
	''' outline instead of appending to it. The primes and both segment lists are cleared first,
	''' because AddLineSegment only appends.
	''' </summary>
	Private Sub MaintainGlass(ByRef oGlass As Glass, ByVal sGlassStartX As Single, ByVal sGlassStartY As Single, ByVal sGlassWidth As Single, ByVal sGlassHeight As Single, ByVal sDOStartX As Single, ByVal sDOStartY As Single, ByVal sDOWidth As Single, ByVal sDOHeight As Single, ByVal FENMEROShapeName As WindowTypes)
		'Clear out any previous Glass Information from the GlassesCollection.
		oGlass.oPC.ClearPrimes()

		'Clear out the Lists to avoid duplication.
		oGlass.GlassSegments.Clear()
		oGlass.DOSegments.Clear()

		'Set the Glass Shape Names
		oGlass.GlassShape = FENMEROShapeName

		' The size and position are stored before the segments are built, because the segment
		' coordinates are read back from these properties.
		oGlass.StartX = sGlassStartX
		oGlass.StartY = sGlassStartY
		oGlass.Width = sGlassWidth
		oGlass.Height = sGlassHeight
		' The four edges form one closed loop: left edge from StartY to StartY+Height, bottom
		' edge, right edge back, then top edge ending at the start point. For example, StartX=10,
		' StartY=20, Width=30, Height=40 gives (10,20)-(10,60), (10,60)-(40,60), (40,60)-(40,20),
		' (40,20)-(10,20). The last segment therefore ends at (StartX, StartY), which the label
		' routines use as their anchor.
		oGlass.GlassSegments.AddLineSegment(oGlass.StartX, oGlass.StartY, oGlass.StartX, oGlass.StartY + oGlass.Height)
        oGlass.GlassSegments.AddLineSegment(oGlass.StartX, oGlass.StartY + oGlass.Height, oGlass.StartX + oGlass.Width, oGlass.StartY + oGlass.Height)
        oGlass.GlassSegments.AddLineSegment(oGlass.StartX + oGlass.Width, oGlass.StartY + oGlass.Height, oGlass.StartX + oGlass.Width, oGlass.StartY)
        oGlass.GlassSegments.AddLineSegment(oGlass.StartX + oGlass.Width, oGlass.StartY, _
                                            oGlass.StartX, oGlass.StartY)

		oGlass.DOStartX = sDOStartX
		oGlass.DOStartY = sDOStartY
		oGlass.DOWidth = sDOWidth
		oGlass.DOHeight = sDOHeight
        ' The daylight-opening rectangle uses the same edge order as the glass, built from its own
        ' DO values, so its last segment also ends at (DOStartX, DOStartY).
        oGlass.DOSegments.AddLineSegment(oGlass.DOStartX, oGlass.DOStartY, oGlass.DOStartX, _
                                         oGlass.DOStartY + oGlass.DOHeight)
        oGlass.DOSegments.AddLineSegment(oGlass.DOStartX, oGlass.DOStartY + oGlass.DOHeight, _
                                         oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY + oGlass.DOHeight)
        oGlass.DOSegments.AddLineSegment(oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY + oGlass.DOHeight, _
                                         oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY)
        oGlass.DOSegments.AddLineSegment(oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY, oGlass.DOStartX, oGlass.DOStartY)
    End Sub
#End Region

    ''' <summary>
    ''' Collects one egress badge for each qualifying glass into a single layer, with DrawOrder 999,
    ''' and adds that layer to the window.
    ''' </summary>
    Public Sub AddEgressLabels(ByVal SourceWindow As AWindow)
        Dim oLayerContainer As New LayerContainer("Egress Label")

        ' Set drawing order so its drawn over glass...
        oLayerContainer.DrawOrder = 999

        Dim bDrawn As Boolean
        ' Declared outside the loop, so when a sash has no segments or no arc matches, the badge
        ' reuses the previous sash's anchor, or (0,0) for the first.
        Dim lX As Single, lY As Single
        Dim oLineSeg As LineSegment
        For Each oGlass As Glass In SourceWindow.glass
            ' Glass with zero or negative width or height gets no badge, even when it qualifies.
            If IsGlassEgress(SourceWindow, oGlass) AndAlso oGlass.Width > 0 AndAlso oGlass.Height > 0 Then
                Dim sDOSegments As SegmentList = OffsetSegments(oGlass.DOSegments, 1)

                If sDOSegments.Count > 0 Then
                    ' When the offset outline ends with a line, that line's end point is the
                    ' anchor. For a rectangle built by MaintainGlass, this is where the closing
                    ' top edge ends.
                    If sDOSegments(sDOSegments.Count - 1).SegmentType = SegmentTypes.Line Then
                        oLineSeg = CType(sDOSegments(sDOSegments.Count - 1), LineSegment)
                        lX = oLineSeg.EndX
                        lY = oLineSeg.EndY
                    Else
                        Dim oRadiusSegment As RadiusSegment
                        ' 7π/4 is 315 degrees. With center (0,0) and radius 10, the anchor becomes
                        ' (7.07, -7.07).
                        Dim lastPoint As Double = (7 * Math.PI) / 4
                        For Each oSegment As ISegment In sDOSegments
                            If oSegment.SegmentType = SegmentTypes.Arc Then
                                oRadiusSegment = CType(oSegment, RadiusSegment)
                                ' A negative StartAngle is moved into 0 to 2π by adding 2π. For
                                ' example, -π/2 becomes about 4.71.
                                Dim maxAngle As Double = oRadiusSegment.StartAngle
                                If maxAngle < 0 Then
                                    maxAngle = (Math.PI * 2) + maxAngle
                                End If
                                ' EndAngle is added as a sweep to give the arc's angular range.
                                ' With StartAngle -π/2 and EndAngle π, the range is 4.71 to 7.85,
                                ' which contains 5.50 (7π/4), so the arc matches. A negative
                                ' EndAngle can never match.
                                Dim minAngle As Double = maxAngle + oRadiusSegment.EndAngle
                                If maxAngle <= (lastPoint) And minAngle >= (lastPoint) Then
                                    lX = oRadiusSegment.CenterX + (oRadiusSegment.Radius * Math.Cos(lastPoint))
                                    lY = oRadiusSegment.CenterY + (oRadiusSegment.Radius * Math.Sin(lastPoint))
                                    ' The first matching arc wins, and any later arcs are ignored.
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

                ' The badge is a filled full circle, swept from 0 to 2π, placed at lX+0.5, lY+0.5
                ' with 1.0.
                Dim glassPrime As New DrawRegion
                glassPrime.Fill = Color.DarkGreen
                ' Tempered glass moves the egress badge 2.5 to the right.
                If IsGlassTempered(SourceWindow, oGlass) Then lX += 2.5
                glassPrime.AddArc(lX + 0.5, lY + 0.5, 1.0F, 0.0F, 2 * Math.PI)
                oLayerContainer.AddPrime(glassPrime)
                ' add E
                oLayerContainer.AddPrime(New DrawLine(lX + 0.25, lY + 0.75, lX + 0.75, lY + 0.75, 0.1F, Color.White, 0))
                ' Together with the stroke above, this draws a white "E" with strokes 0.1 wide
                ' inside the square from 0.25 to 0.75 past the anchor: top and bottom bars, a
                ' spine at x+0.25, and a shorter middle bar ending at x+0.5.
                oLayerContainer.AddPrime(New DrawLine(lX + 0.25, lY + 0.75, lX + 0.25, lY + 0.25, 0.1F, Color.White, 0))
                oLayerContainer.AddPrime(New DrawLine(lX + 0.25, lY + 0.25, lX + 0.75, lY + 0.25, 0.1F, Color.White, 0))
                oLayerContainer.AddPrime(New DrawLine(lX + 0.25, lY + 0.5, lX + 0.5, lY + 0.5, 0.1F, Color.White, 0))

                ' Once set, this flag stays true for the rest of the loop, so one qualifying sash
                ' is enough to add the layer.
                bDrawn = True
            End If
        Next

        ' The layer is attached only when at least one badge was drawn, so a window with no egress
        ' glass gets no empty layer.
        If bDrawn Then
            SourceWindow.oPC.AddLayer(oLayerContainer)
        End If
    End Sub

    ''' <summary>
    ''' Works like AddEgressLabels but uses IsGlassWOCD, a yellow fill and a "W" glyph, in its own
    ''' layer, also with DrawOrder 999.
    ''' </summary>
    Public Sub AddWOCDLabels(ByVal SourceWindow As AWindow)
        Dim oLayerContainer As New LayerContainer("WOCD Label")

        ' Set drawing order so its drawn over glass...
        oLayerContainer.DrawOrder = 999

        Dim bDrawn As Boolean
        Dim lX As Single, lY As Single
        Dim oLineSeg As LineSegment
        For Each oGlass As Glass In SourceWindow.glass
            If IsGlassWOCD(SourceWindow, oGlass) AndAlso oGlass.Width > 0 AndAlso oGlass.Height > 0 Then
                Dim sDOSegments As SegmentList = OffsetSegments(oGlass.DOSegments, 1)

                If sDOSegments.Count > 0 Then
                    If sDOSegments(sDOSegments.Count - 1).SegmentType = SegmentTypes.Line Then
                        oLineSeg = CType(sDOSegments(sDOSegments.Count - 1), LineSegment)
                        lX = oLineSeg.EndX
                        lY = oLineSeg.EndY
                    Else
                        Dim oRadiusSegment As RadiusSegment
                        Dim lastPoint As Double = (7 * Math.PI) / 4
                        For Each oSegment As ISegment In sDOSegments
                            If oSegment.SegmentType = SegmentTypes.Arc Then
                                oRadiusSegment = CType(oSegment, RadiusSegment)
                                Dim maxAngle As Double = oRadiusSegment.StartAngle
                                If maxAngle < 0 Then
                                    maxAngle = (Math.PI * 2) + maxAngle
                                End If
                                Dim minAngle As Double = maxAngle + oRadiusSegment.EndAngle
                                If maxAngle <= (lastPoint) And minAngle >= (lastPoint) Then
                                    lX = oRadiusSegment.CenterX + (oRadiusSegment.Radius * Math.Cos(lastPoint))
                                    lY = oRadiusSegment.CenterY + (oRadiusSegment.Radius * Math.Sin(lastPoint))
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

                Dim glassPrime As New DrawRegion
                glassPrime.Fill = Color.Yellow
                ' Each of the two checks that is true moves the badge another 2.5 to the right, so
                ' the W sits at lX, lX+2.5 or lX+5. For example, glass that is both tempered and
                ' egress gets lX+5.
                If IsGlassTempered(SourceWindow, oGlass) Then lX += 2.5
                If IsGlassEgress(SourceWindow, oGlass) Then lX += 2.5
                glassPrime.AddArc(lX + 0.5, lY + 0.5, 1.0F, 0.0F, 2 * Math.PI)
                oLayerContainer.AddPrime(glassPrime)
                ' add W
                oLayerContainer.AddPrime(New DrawLine(lX + 0.125, lY + 0.75, lX + 0.25, lY + 0.25, 0.1F, Color.White, 0))
                ' Together with the stroke above, this draws a zigzag "W" whose points alternate
                ' between y+0.75 and y+0.25, stepping x by 0.125 from 0.125 to 0.625.
                oLayerContainer.AddPrime(New DrawLine(lX + 0.25, lY + 0.25, lX + 0.375, lY + 0.75, 0.1F, Color.White, 0))
                oLayerContainer.AddPrime(New DrawLine(lX + 0.375, lY + 0.75, lX + 0.5, lY + 0.25, 0.1F, Color.White, 0))
                oLayerContainer.AddPrime(New DrawLine(lX + 0.5, lY + 0.25, lX + 0.625, lY + 0.75, 0.1F, Color.White, 0))

                bDrawn = True
            End If
        Next

        If bDrawn Then
            SourceWindow.oPC.AddLayer(oLayerContainer)
        End If
    End Sub

    ''' <summary>
    ''' Starts from True and clears the result only for the sashes that each window style excludes.
    ''' Styles that match none of the branches keep every glass eligible, subject to the final
    ''' whole-window check.
    ''' </summary>
    Private Function IsGlassEgress(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass) As Boolean
        IsGlassEgress = True

        ' Other-shape windows never qualify.
        If CSSharedFunctions.CC_IsOtherShape(SourceWindow) Then
            IsGlassEgress = False
        ElseIf CSSharedFunctions.CC_IsDoubleHung(SourceWindow) Or CSSharedFunctions.CC_IsSingleHung(SourceWindow) Or _
            CSSharedFunctions.CC_IsTripleSlider(SourceWindow) Or CSSharedFunctions.CC_IsPictureSlider(SourceWindow) Or CSSharedFunctions.CC_IsTripleSliding(SourceWindow) Then
            ' For these styles, a window with fewer than two glasses has no eligible glass.
            ' Otherwise only the glass at index 1 is excluded, so index 0 and any index from 2
            ' upward stay eligible.
            If SourceWindow.Glass.Count < 2 OrElse SourceWindow.Glass.Item(1) Is SourceGlass Then
                IsGlassEgress = False
            End If
        Else
            Dim Reverse_Operation As String = ""
            Dim Hinging_Operation As String = ""
            If CSSharedFunctions.CC_IsSingleSlider(SourceWindow) Then
                Reverse_Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Reverse Operation", True, "")
                ' Reverse Operation "Yes" excludes glass 0, and "No" excludes glass 1. Any other
                ' answer, including the "" default, excludes neither.
                If SourceWindow.Glass.Count < 2 OrElse (SourceWindow.Glass.Item(0) Is SourceGlass And Reverse_Operation = "Yes") OrElse (SourceWindow.Glass.Item(1) Is SourceGlass And Reverse_Operation = "No") Then     'LEFT sash
                    IsGlassEgress = False
                End If
            ElseIf CSSharedFunctions.CC_IsSingleSliding(SourceWindow) Then
                Hinging_Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
                ' Hinging "FA" excludes glass 0, and "AF" excludes glass 1. Any other value leaves
                ' both eligible.
                If SourceWindow.Glass.Count < 2 OrElse (SourceWindow.Glass.Item(0) Is SourceGlass And Hinging_Operation = "FA") OrElse (SourceWindow.Glass.Item(1) Is SourceGlass And Hinging_Operation = "AF") Then
                    IsGlassEgress = False
                End If
            ElseIf CSSharedFunctions.CC_IsQuadSliding(SourceWindow) Then
                Hinging_Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
                ' With at least four glasses, "SAAS" excludes glasses 0 and 3, and "ASSA" excludes
                ' glasses 1 and 2. Fewer than four glasses excludes all of them.
                If SourceWindow.Glass.Count < 4 OrElse (SourceWindow.Glass.Item(0) Is SourceGlass And Hinging_Operation = "SAAS") OrElse (SourceWindow.Glass.Item(1) Is SourceGlass And Hinging_Operation = "ASSA") OrElse (SourceWindow.Glass.Item(2) Is SourceGlass And Hinging_Operation = "ASSA") OrElse (SourceWindow.Glass.Item(3) Is SourceGlass And Hinging_Operation = "SAAS") Then
                    IsGlassEgress = False
                End If
            End If
        End If

        ' The per-sash result counts only if the whole window also passes CC_MeetsMilenixEgress.
        Return IsGlassEgress AndAlso CSSharedFunctions.CC_MeetsMilenixEgress(SourceWindow)
    End Function

    ''' <summary>
    ''' Applies the same per-sash exclusions as IsGlassEgress, so a change to one set of rules would
    ''' need the same change in the other to keep them aligned.
    ''' </summary>
    Private Function IsGlassWOCD(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass) As Boolean
        IsGlassWOCD = True

        If CSSharedFunctions.CC_IsOtherShape(SourceWindow) Then
            IsGlassWOCD = False
        ElseIf CSSharedFunctions.CC_IsDoubleHung(SourceWindow) Or CSSharedFunctions.CC_IsSingleHung(SourceWindow) Or _
            CSSharedFunctions.CC_IsTripleSlider(SourceWindow) Or CSSharedFunctions.CC_IsPictureSlider(SourceWindow) Or CSSharedFunctions.CC_IsTripleSliding(SourceWindow) Then
            If SourceWindow.Glass.Count < 2 OrElse SourceWindow.Glass.Item(1) Is SourceGlass Then
                IsGlassWOCD = False
            End If
        Else
            Dim Reverse_Operation As String = ""
            Dim Hinging_Operation As String = ""
            If CSSharedFunctions.CC_IsSingleSlider(SourceWindow) Then
                Reverse_Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Reverse Operation", True, "")
                If SourceWindow.Glass.Count < 2 OrElse (SourceWindow.Glass.Item(0) Is SourceGlass And Reverse_Operation = "Yes") OrElse (SourceWindow.Glass.Item(1) Is SourceGlass And Reverse_Operation = "No") Then     'LEFT sash
                    IsGlassWOCD = False
                End If
            ElseIf CSSharedFunctions.CC_IsSingleSliding(SourceWindow) Then
                Hinging_Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
                If SourceWindow.Glass.Count < 2 OrElse (SourceWindow.Glass.Item(0) Is SourceGlass And Hinging_Operation = "FA") OrElse (SourceWindow.Glass.Item(1) Is SourceGlass And Hinging_Operation = "AF") Then
                    IsGlassWOCD = False
                End If
            ElseIf CSSharedFunctions.CC_IsQuadSliding(SourceWindow) Then
                Hinging_Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
                If SourceWindow.Glass.Count < 4 OrElse (SourceWindow.Glass.Item(0) Is SourceGlass And Hinging_Operation = "SAAS") OrElse (SourceWindow.Glass.Item(1) Is SourceGlass And Hinging_Operation = "ASSA") OrElse (SourceWindow.Glass.Item(2) Is SourceGlass And Hinging_Operation = "ASSA") OrElse (SourceWindow.Glass.Item(3) Is SourceGlass And Hinging_Operation = "SAAS") Then
                    IsGlassWOCD = False
                End If
            End If
        End If

        ' A sash counts only when the whole window also passes CC_HasMilenixWOCD. The whole-window
        ' check is evaluated only if the per-sash result is still True.
        Return IsGlassWOCD AndAlso CSSharedFunctions.CC_HasMilenixWOCD(SourceWindow)
    End Function

    ''' <summary>
    ''' Starts from the base class settings and only changes flags. Because bow/bay and door-lite
    ''' sets touch different fields, the order of the window sets does not change the result.
    ''' </summary>
    Protected Overrides Function GetDimensionDrawingSettings(ByVal SourceWrap As AVSAWrapping, ByVal SectionToDraw As DrawingSection) As DimensionDrawingSettings
        GetDimensionDrawingSettings = MyBase.GetDimensionDrawingSettings(SourceWrap, SectionToDraw)

        ' With no window sets, the base settings are returned unchanged.
        If SourceWrap.WindowSets.Count > 0 Then
            Dim wSet As AWindowset
            For Each wSet In SourceWrap.WindowSets
                Select Case wSet.ProductConfiguration
                    ' Any bow or bay set hides both the individual and the overall width
                    ' dimensions for the whole wrapping.
                    Case ProductConfigurations.BowWall, ProductConfigurations.BayWall
                        GetDimensionDrawingSettings.IndividualDetails.ShowWidth = False
                        GetDimensionDrawingSettings.OverallDetails.ShowWidth = False
                    Case ProductConfigurations.DoorLite
                        GetDimensionDrawingSettings.MiscDetails.Draw = True
                        GetDimensionDrawingSettings.MiscDetails.ShowWidth = True
                End Select
            Next
        End If
    End Function

    ''' <summary>
    ''' For each bow or bay wall, adds to each unit's "Bow Bay Section" layer a dimension line
    ''' showing the unit's width, placed beside that unit's lowest long edge. It then draws the
    ''' set's overall frame width.
    ''' </summary>
    Private Sub DrawNewBayBowDimensionLines(ByRef SourceCommon As AVSACommon)
        For Each setWindow As Windowset In SourceCommon.WindowSets
            If setWindow.ProductConfiguration = ProductConfigurations.BowWall OrElse setWindow.ProductConfiguration = ProductConfigurations.BayWall Then
                Dim padding As Single = 5

                ' angle is the running edge angle for the current unit. It starts from
                ' BB_GetEdgeAngle and is reduced by winDeflectAngle as the units are passed.
                Dim winDeflectAngle As Single = CommonConstants.BB_GetAngleofDeflection(setWindow, True)
                Dim angle As Single = CommonConstants.BB_GetEdgeAngle(setWindow, True)
                For Each setWin As Window In setWindow.Windows
                    Dim winLayer As LayerContainer = CommonConstants.GetLayerByName(setWin.oPC.oLayers, "Bow Bay Section")
                    If winLayer IsNot Nothing Then
                        For Each prime As Object In winLayer.oPrimes
                            If TypeOf prime Is DrawRegion Then
                                ' min starts at 0, so only lines with an endpoint at Y of 0 or
                                ' lower can be chosen. On ties, the later line wins, because the
                                ' test uses <=.
                                Dim min As Single = 0
                                Dim curLine As DrawRegion.RegionLine = Nothing
                                ' prime is typed Object, so RegionItems is resolved at run time,
                                ' which Option Strict Off allows.
                                For Each regionItem As DrawRegion.RegionItem In prime.RegionItems
                                    Dim line As DrawRegion.RegionLine = CType(regionItem.Item, DrawRegion.RegionLine)
                                    ' Lines of length 5.001 or less are skipped, so short edges
                                    ' are never dimensioned.
                                    If Distance(line) > 5.001 Then
                                        If line.Y1 <= min Then
                                            min = line.Y1
                                            curLine = line
                                        End If
                                        If line.Y2 <= min Then
                                            min = line.Y2
                                            curLine = line
                                        End If
                                    End If
                                Next

                                ' The offset is 5 units along the edge's normal. For example,
                                ' angle 0 gives offsetX 0 and offsetY 5, which places the
                                ' dimension 5 below the edge in Y.
                                Dim offsetX As Single = CSng(padding * Math.Sin(angle))
                                Dim offsetY As Single = CSng(padding * Math.Cos(angle))

                                If curLine Is Nothing Then
                                    ' If no line qualifies, the search of this layer stops without
                                    ' a dimension.
                                    Exit For
                                End If

                                ' The dimension runs parallel to the chosen edge and shows
                                ' setWin.Width as its value.
                                Dim winDimension As New Primes.DrawDimensionLine(curLine.X1 - offsetX, curLine.Y1 - offsetY, curLine.X2 - offsetX, curLine.Y2 - offsetY, 0, setWin.Width, 10, Color.Black, "Arial", 0, DimensionOrientation.AutoAutoSmart)
                                winLayer.AddPrime(winDimension)

                                ' Only the first DrawRegion in the layer is measured.
                                Exit For

                            End If
                        Next
                    End If
                    ' On a bow wall the angle turns by one deflection after every unit. For
                    ' example, four units use angle, angle-d, angle-2d and angle-3d.
                    If setWindow.ProductConfiguration = ProductConfigurations.BowWall Then
                        angle -= winDeflectAngle
                    Else
                        ' On a bay wall the angle turns only after the first unit and after the
                        ' second-to-last unit, so every unit in between shares one angle. On a bow
                        ' wall it turns after every unit. The order matters because each unit's
                        ' dimension uses the angle left by the units before it.
                        If setWin.Equals(setWindow.Windows(0)) OrElse setWin.Equals(setWindow.Windows(setWindow.Windows.Count - 2)) Then
                            angle -= winDeflectAngle
                        End If
                    End If
                Next

                ' Drawn once per wall, after all of its units have been dimensioned.
                Me.DrawBayBowOverallFrameWidth(setWindow, SourceCommon)
            End If
        Next
    End Sub

End Class
