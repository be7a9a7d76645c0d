' Computes the vertical position, relative to Window.StartY, of the springline bar in a sunburst
' grille. It first collects the offsets, daylight-opening sizes, radius and glass-bar offsets. It
' then finds a raw bar edge (sprOro) from the arc geometry or the shortest vertical side. It
' centres the bar and, for rectangle windows, pulls it down by the configured drops or onto an
' even band split. Finally it may lower the result so that the bands below and the gaps above fit
' the daylight opening.
Imports SharedLibrary
Imports WeltaRia.InterfaceHelpers

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "GetSprBarYLoc"
    ''' <summary>
    ''' numhigh is the number of bands below the springline. The result is a bar centre line
    ''' measured from Window.StartY, not an absolute Y.
    ''' </summary>
    Private Function GetSprBarYLoc(ByVal oGlass As Glass, ByVal oWindow As AWindow, ByVal joineryI As JoineryInfoSunburst, ByVal numhigh As Single) As Single

        Dim qarea As Single
        Dim qwidth As Single

        Dim rad As Single
        Dim ep As Single

        Dim oShape As WindowTypes
        Dim distanceToVertex As Single
        Dim HeadOffset As Single
        Dim sprYLoc As Single
        Dim OverallGlassHeight As Single
        Dim SideOffset As Single
        Dim oLine As LineSegment = Nothing
        Dim oLineB As LineSegment = Nothing
        Dim dim1 As Single
        Dim dim2 As Single
        Dim barsforky As Single
        Dim sprOro As Single
        Dim yright As Single
        Dim ysection As Single
        Dim backedge As Single
        Dim orbar As Single
        Dim eyetravel As Single
        Dim seg As ISegment
        Dim bandLoc As Integer
        Dim ojstdoX As Single

        Dim oRadius As RadiusSegment
        Dim oSegList As SegmentList
        Dim bandsbelowSpr As Single

        'determine glass layout and get window with no libraries
        Call GetGlassShape(oGlass, oShape)
        HeadOffset = joineryI.LightSpeedHeightOffset
        SideOffset = joineryI.LightSpeedWidthOffset
        ep = oGlass.DOStartY + oGlass.DOHeight
        ' ojstdoX, qwidth, barsforky and qarea are never assigned elsewhere in this method, so
        ' every later formula takes them from these two calls.
        GetDOWidth(oGlass, oWindow, ojstdoX, qwidth, joineryI)
        GetDOHeight(oGlass, oWindow, barsforky, qarea, joineryI)

        ' This default radius holds only until a radius segment in the eyebrow branch replaces it.
        If Not Window.Dimensions.FindByType(MeasurementTypes.tTotalHeight) Is Nothing Then
            rad = Window.Dimensions.FindByType(MeasurementTypes.tTotalHeight).Value - Window.Height + ep
        End If

        ' When the lower rectangle pattern is on, the sill measurement is stored early because the
        ' ellipse branch reads sprYLoc as its offset. Otherwise that offset stays 0.
        If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
            If Not Window.Dimensions.FindByType(MeasurementTypes.tSill) Is Nothing Then
                sprYLoc = Window.Dimensions.FindByType(MeasurementTypes.tSill).Value
            End If
        End If

        bandsbelowSpr = numhigh

        Select Case oShape
            Case WindowTypes.EyebrowArch, WindowTypes.Eyebrow
                ' Segments come from the glass outline or the daylight opening, matching where
                ' divisions start.
                oSegList = oGlass.DOSegments
                If joineryI.DivisionStartPoint = DivisionStartPointEnum.GLAPoint Then oSegList = oGlass.GlassSegments

                ' An eyebrow arch is measured on the cut-length glass built from the coping
                ' offsets, when one is produced.
                If oGlass.GlassShape = WindowTypes.EyebrowArch Then
                    Dim oGrillStru As New BaseGrilleStructure
                    oGrillStru.DrawToCutLength = True
                    oGrillStru.DrawGrilleBars = True
                    oGrillStru.BarThickness = 0.5
                    If joineryI.DivisionStartPoint = DivisionStartPointEnum.DOPoint Then oGrillStru.CopingStartPoint = DivisionStartPointEnum.DOPoint Else oGrillStru.CopingStartPoint = DivisionStartPointEnum.GLAPoint

                    oGrillStru.CopingOffsetHead = joineryI.LightSpeedHeightOffset
                    oGrillStru.CopingOffsetSill = joineryI.LightSpeedHeightOffset
                    oGrillStru.CopingOffsetSide = joineryI.LightSpeedWidthOffset

                    Call GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, oGrillStru)

                    If Not IsNothing(oGrillStru.Glass) Then oSegList = oGrillStru.Glass.DOSegments

                End If

                ' The last radius segment sets rad. Among vertical lines, oLineB keeps the
                ' shortest, whose upper end is where the side meets the arc.
                For Each seg In oSegList
                    If seg.SegmentType = SegmentTypes.Radius Then
                        oRadius = seg
                        rad = oRadius.Radius
                    ElseIf seg.SegmentType = SegmentTypes.Line Then
                        oLine = seg
                        ' Rounding the angle to 4 and then 3 places lets nearly vertical lines
                        ' match. For example, π/2 becomes 1.5708 and then 1.571, so a line at
                        ' 1.5712 rad still counts.
                        If System.Math.Round(System.Math.Round(DrawingHelpers.GetAngle(oLine), 4), 3) = System.Math.Round(System.Math.Round(Math.PI / 2, 4), 3) Or System.Math.Round(System.Math.Round(DrawingHelpers.GetAngle(oLine), 4), 3) = System.Math.Round(System.Math.Round(3 * Math.PI / 2, 4), 3) Then
                            If IsNothing(oLineB) Then oLineB = oLine
                            If oLine.Length < oLineB.Length Then oLineB = oLine
                        End If
                    End If
                Next
                If rad = 0 And oGlass.GlassShape = WindowTypes.Rectangle Then
                    rad = qwidth / 2 + HeadOffset
                End If

        End Select

        ' Missing glass-bar offsets leave dim1 and dim2 at 0.
        If Not oWindow.Dimensions.FindByType(MeasurementTypes.tGlassBarXOffset) Is Nothing Then
            dim1 = oWindow.Dimensions.FindByType(MeasurementTypes.tGlassBarXOffset).Value
        End If
        If Not oWindow.Dimensions.FindByType(MeasurementTypes.tGlassBarYOffset) Is Nothing Then
            dim2 = oWindow.Dimensions.FindByType(MeasurementTypes.tGlassBarYOffset).Value
        End If

        'window relative location calc

        Select Case oShape
            Case WindowTypes.EyebrowArch
                ' This places the circle centre at the top of the opening minus R, with R = rad -
                ' HeadOffset, and adds the chord height at half width. For example, R=20,
                ' qwidth=32 and top=30 give 12 + 10 = 22, less one bar thickness.
                sprOro = (Math.Sqrt((rad - HeadOffset) ^ 2 - (qwidth / 2) ^ 2) - (rad - HeadOffset - (barsforky + qarea)) - Grilleapp.BarThickness)

                ' The top of a real vertical side replaces the computed height, minus one bar
                ' thickness so the bar sits just under it.
                If Not IsNothing(oLineB) Then
                    If oGlass.GlassShape <> WindowTypes.Rectangle Then
                        If oLineB.EndY > oLineB.StartY Then
                            sprOro = oLineB.EndY - Grilleapp.BarThickness
                        Else
                            sprOro = oLineB.StartY - Grilleapp.BarThickness
                        End If
                    End If
                End If
            Case WindowTypes.Ellipse, WindowTypes.EllipseArch
                sprOro = CSng(Window.StartY + sprYLoc)
            Case WindowTypes.Eyebrow
                ' When the reach exceeds the radius, the bar drops to StartY less dim2. Otherwise
                ' Abs keeps the square root real.
                If rad - HeadOffset < Window.Width + dim1 - (ojstdoX - Window.StartX) Then
                    sprOro = CSng(Window.StartY + 0 - dim2 - Grilleapp.BarThickness)
                Else
                    sprOro = CSng(Window.StartY + Math.Sqrt(Math.Abs((rad - HeadOffset) ^ 2 - (Window.Width + dim1 - (ojstdoX - Window.StartX)) ^ 2)) - dim2 - Grilleapp.BarThickness)
                End If

                ' Unlike the arch case, a vertical side here always overrides, whatever the glass
                ' shape.
                If Not IsNothing(oLineB) Then
                    If oLineB.EndY > oLineB.StartY Then
                        sprOro = oLineB.EndY - Grilleapp.BarThickness
                    Else
                        sprOro = oLineB.StartY - Grilleapp.BarThickness
                    End If
                End If
        End Select

        ' An ellipse returns its offset unchanged. For other shapes, adding half a bar thickness
        ' turns the bar's lower edge into its centre line.
        If oShape = WindowTypes.Ellipse Or oShape = WindowTypes.EllipseArch Then
            sprYLoc = sprOro - Window.StartY
        Else
            sprYLoc = sprOro + Grilleapp.BarThickness / 2 - Window.StartY
        End If
        'this bit of code places the radius bars so it is located below the the gl bar
        If Window.WindowType = WindowTypes.Rectangle Then
            ' The "Perim" option lowers the bar by the springline offset. A value of -999 or less
            ' means that offset is unset, so the outside radius drop is used instead.
            If Not oGlass.Questions("Additional Rectangle Options") Is Nothing Then
                If oGlass.Questions("Additional Rectangle Options").Visible Then
                    If InStr(oGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 Then
                        If joineryI.RectangleAppliedasSunburst_SpringlineOffset > -999 Then
                            sprYLoc = sprYLoc - joineryI.RectangleAppliedasSunburst_SpringlineOffset
                        Else
                            sprYLoc = sprYLoc - joineryI.RectangleAppliedasSunburst_OutSideRadiusDrop
                        End If
                    End If
                End If
            End If
            ' If the bar lands below mid-height, it is moved to the top of the Number High bands.
            ' Those bands come from splitting the opening evenly.
            If sprYLoc < barsforky + qarea / 2 - Window.StartY Then
                ' number of bands: the horizontal bars, the radius bars and one more
                bandLoc = CInt(oGlass.Questions("Number High").CurrentFloatValue)
                bandLoc = bandLoc + CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
                bandLoc = bandLoc + 1
                If Not oGlass.Questions("Additional Rectangle Options") Is Nothing Then
                    If oGlass.Questions("Additional Rectangle Options").Visible Then
                        If InStr(oGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 Then bandLoc = bandLoc - 1
                    End If
                End If

                ' For example, Number High 2, 3 radius bars and no Perim give bandLoc 6. With
                ' qarea 60, each band is 10, so sprYLoc becomes 20 + barsforky - StartY.
                distanceToVertex = qarea / bandLoc
                sprYLoc = distanceToVertex * oGlass.Questions("Number High").CurrentFloatValue + barsforky - Window.StartY
            End If

        End If

        'this bit of code places the radius bars so horizontal bar number one is located below the the CXW bar in

        yright = (sprOro - OverallGlassHeight - (bandsbelowSpr - 1) * Grilleapp.BarThickness) / bandsbelowSpr

        ' Before this point, yright divided the height up to sprOro, less the bars between bands,
        ' into numhigh equal bands. Shapes other than these four leave eyetravel at 0.
        Select Case oShape
            Case WindowTypes.EyebrowArch, WindowTypes.Eyebrow
                eyetravel = joineryI.EyebrowMultiplier
            Case WindowTypes.Ellipse, WindowTypes.EllipseArch
                eyetravel = joineryI.EllipseMultiplier
        End Select

        Select Case oShape
            Case WindowTypes.EyebrowArch, WindowTypes.Eyebrow, WindowTypes.Ellipse, WindowTypes.EllipseArch
                ' This adjustment runs only when the window itself is not a rectangle.
                If Window.WindowType <> WindowTypes.Rectangle Then
                    orbar = CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
                    ' backedge is each gap above sprOro up to the top of the opening, after
                    ' removing orbar+1 bar thicknesses, shared over orbar+1 gaps.
                    backedge = (Window.StartY + barsforky + qarea - sprOro - Grilleapp.BarThickness - Grilleapp.BarThickness * orbar) / (orbar + 1)
                    ' This branch runs when a lower band, scaled by the multiplier, is larger than
                    ' an upper gap. The whole opening is then shared again.
                    If yright * eyetravel > backedge Then

                        sprOro = barsforky + qarea

                        ' The height without bars is split so that each upper gap is eyetravel
                        ' times a lower band. For example, qarea 60, 2 bands, 3 radius bars, bar
                        ' 0.5 and multiplier 1 give 57.5 / 6 ≈ 9.58.
                        yright = (qarea - (bandsbelowSpr + orbar) * Grilleapp.BarThickness) / (bandsbelowSpr + (orbar + 1) * eyetravel)
                        ' This is the centre of the bar sitting on the lower bands. In the example
                        ' above it is barsforky + 19.17 + 0.5 + 0.25 - StartY.
                        ysection = barsforky + yright * bandsbelowSpr + Grilleapp.BarThickness * (bandsbelowSpr - 1) + Grilleapp.BarThickness / 2 - Window.StartY
                        ' The new value is applied only if it moves the bar lower, never higher.
                        If ysection < sprYLoc Then sprYLoc = ysection
                    End If
                End If
        End Select

        ' The returned value is relative to Window.StartY, as are all the assignments above.
        Return sprYLoc
    End Function

#End Region

End Class
