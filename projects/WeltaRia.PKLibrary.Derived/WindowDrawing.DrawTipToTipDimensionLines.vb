' Draws tip-to-tip overall dimension lines on a window drawing: a frame-width line and a
' frame-height line, each stretched by offsets that a library function returns for the resolved
' tip-to-tip type. The sub first runs a chain of guards and works out that type, then builds the
' width line and then the height line. Each line gets its label from GetTipToTipDimensionLineText
' and is handed to AddDrawDimension along with the matching existing-line and detail-line lists.
' For a MultiCurve windowset, the width is split into side 1 and side 2 lines, one pair per
' distinct vertical start.
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia
Imports WeltaRia.VSALibrary
Imports WeltaRia.Interface

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    ''' <summary>
    ''' Adds lines only through AddDrawDimension into the passed lists; any guard that fails returns
    ''' before anything is added.
    ''' </summary>
    Protected Overrides Sub DrawTipToTipDimensionLines(ByVal SourceWrap As WeltaRia.AVSAWrapping, ByVal SectionToDraw As DrawingSection, ByVal DrawingSettings As NonCS_DrawingLogic.DimensionDrawingSettings, ByVal WidthDetailLines As List(Of NonCS_DrawingLogic.DrawDimensionClass), ByVal HeightDetailLines As List(Of NonCS_DrawingLogic.DrawDimensionClass), ByVal ExistingVerticalLines As List(Of NonCS_DrawingLogic.DrawDimensionClass), ByVal ExistingHorizontalLines As List(Of NonCS_DrawingLogic.DrawDimensionClass))
        Dim tip_settings As NonCS_DrawingLogic.DimensionDrawingDetail = DrawingSettings.TipToTipDetails
        ' Nothing is drawn when the detail is switched off or when it would show neither width nor
        ' height.
        If tip_settings.Draw = False Then Return
        If tip_settings.ShowWidth = False AndAlso tip_settings.ShowHeight = False Then Return
        ' Every later step reads only the first windowset, so layouts with zero or several
        ' windowsets are skipped.
        If SourceWrap.WindowSets.Count <> 1 Then Return
        Dim WndSet As AWindowset = SourceWrap.WindowSets(0)

        'attempt to account for case 00016076: draw frame to frame dimensions, if aligning with mull, and regular, no gap, corner units.
        If WndSet.Shape <> WindowTypes.Rectangular Then Return
        If WndSet.HasAlignedWithMulls Then Return
        If WndSet.ProductConfiguration = ProductConfigurations.Sloped OrElse WndSet.ProductConfiguration = ProductConfigurations.Gable Then Return

        Dim OveralldimType As TipToTipTypes = SharedLibrary.GetTipToTipType(WndSet.Dimensions)
        Dim dimWorkflowSetting As DimensionWorkflowSettingsTS = DimensionWorkflowSettingsTS.GetSettings(WndSet)
        ' Under manual entry, a ghost FF type is reset to Undefined so that it goes through the
        ' answer scan below instead of being drawn directly.
        If dimWorkflowSetting.CurrentWorkFlow = DimensionWorkflowSettingsTS.WorkflowTypes.LANTEVIA_Manual_Entry AndAlso OveralldimType = TipToTipTypes.FF_GhostDim Then
            OveralldimType = TipToTipTypes.Undefined
        End If
        If OveralldimType = TipToTipTypes.Undefined Then
            Dim bIsFF_G As Boolean = False
            ' The first visible answer whose backend name maps to FF_G settles the type; if no
            ' visible answer does, the sub returns without drawing.
            For Each answer As Answer In WndSet.Dimensions("TipToTip Measurement Type").Answers
                If answer.Visible Then
                    Dim dimtype As TipToTipTypes = SharedLibrary.GetTipToTipType(answer.BackendName)
                    If dimtype = TipToTipTypes.FF_G Then
                        bIsFF_G = True
                        Exit For
                    End If
                End If
            Next
            If bIsFF_G Then
                OveralldimType = TipToTipTypes.FF_G
            Else
                Return
            End If
        End If
        ' One offsets object serves both axes: left and right offsets for width, bottom and top
        ' offsets for height.
        Dim Offsets As OffsetSettings = CType(LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", New Object() {WndSet, OveralldimType}), OffsetSettings)
        ' These two variables are reused: for width they hold the left and right offsets, and for
        ' height they hold the bottom and top offsets.
        Dim addOffsetH As Double
        Dim addOffsetV As Double
        Dim overallDim As Dimension
        Dim tmpinfo As String
        Dim startX As Double
        Dim endX As Double

        Dim bMultiCurve As Boolean = False
        If DrawingSettings.TipToTipDetails.ShowWidth Then
            Dim iMultiCurveIndex As Integer = 0
            ' The earlier count check leaves a single windowset, so this tests that windowset's
            ' configuration.
            For i As Integer = 0 To SourceWrap.WindowSets.Count - 1
                If SourceWrap.WindowSets(i).ProductConfiguration = ProductConfigurations.MultiCurve Then
                    iMultiCurveIndex = i
                    bMultiCurve = True
                    Exit For
                End If
            Next
            If bMultiCurve = False Then

                overallDim = WndSet.Dimensions("Overall Frame Width")
                If overallDim IsNot Nothing AndAlso overallDim.Value > 0 Then
                    addOffsetH = Offsets.LeftSideOffset
                    addOffsetV = Offsets.RightSideOffset

                    ' With both side offsets at zero, no tip-to-tip width line is added.
                    If addOffsetH <> 0 OrElse addOffsetV <> 0 Then
                        ' The sentinels let the first window set both extents; with no windows
                        ' startX stays above endX, and the check below skips drawing.
                        startX = Double.MaxValue
                        endX = Double.MinValue
                        For Each w As AWindow In WndSet.Windows
                            startX = Math.Min(startX, w.StartX)
                            endX = Math.Max(endX, w.EndX)
                        Next
                        If startX < endX Then
                            startX -= addOffsetH
                            endX += addOffsetV
                            ' This is checked again because negative offsets can invert the span:
                            ' windows from 0 to 100 with offsets -60 and -50 give 60 to 50, so
                            ' nothing is drawn.
                            If startX < endX Then
                                ' The label adds both offsets to the stored frame width, so 1000
                                ' with offsets 20 and 30 reads 1050, matching the widened span.
                                tmpinfo = GetTipToTipDimensionLineText(overallDim.Value + addOffsetH + addOffsetV, OveralldimType, DrawingSettings)
                                ' Single.MaxValue fills the argument that the corner branch sets
                                ' to 10000 minus the row's StartY.
                                AddDrawDimension(ExistingHorizontalLines, WidthDetailLines, startX, endX, Single.MaxValue, tmpinfo, tip_settings.FontSize, tip_settings.FontFamily, tip_settings.Color)
                            End If
                        End If
                    End If
                End If
            Else
                'do special case frame dims, 'top' dimension line draws frame to frame for corner unit, singles unit draw from glass to glass
                'plus dims align on corner unit
                Dim dic As New Dictionary(Of Single, CornerUnitOverallDimensionLineDetailsCustom)
                ' The side carries across windows and windowsets; a MultiCurve window's Corner
                ' Unit Location answer switches it, and later windows add to that side until
                ' another answer changes it.
                Dim side As String = "Side 1"
                Dim wndst As AWindowset = SourceWrap.WindowSets(0)
                For Each Curve As AWindowset In SourceWrap.WindowSets
                    Dim overallDetail As New CornerUnitOverallDimensionLineDetailsCustom
                    For Each win As AWindow In Curve.Windows
                        If win.ProductConfiguration = ProductConfigurations.MultiCurve Then
                            Dim locationQuestion As Dimension = win.Dimensions("Corner Unit Location")
                            If locationQuestion IsNot Nothing AndAlso locationQuestion.CurrentAnswer IsNot Nothing AndAlso locationQuestion.CurrentAnswerBackendName <> side Then
                                side = locationQuestion.CurrentAnswerBackendName
                            End If
                        End If
                        Select Case side
                            Case "Side 1"
                                ' Side 1 keeps the smallest window start and side 2 keeps the
                                ' largest window end; the widths simply add up.
                                If win.StartX < overallDetail.Side1StartX Then overallDetail.Side1StartX = win.StartX
                                overallDetail.Side1Width += win.Width
                            Case "Side 2"
                                If win.EndX > overallDetail.Side2EndX Then overallDetail.Side2EndX = win.EndX
                                overallDetail.Side2Width += win.Width
                        End Select
                    Next
                    ' Mulls before the first Angled Mull add to side 1 and later ones to side 2;
                    ' an angled mull itself adds to neither width.
                    Dim mullside As Integer = 1
                    For Each mull As Mull In Curve.mulls
                        Dim question As ExtensibleMullQuestion = mull.Questions("Mull Angle Type")
                        If question IsNot Nothing AndAlso question.CurrentAnswerBackendName = "Angled Mull" Then
                            mullside = 2
                        Else
                            If mullside = 1 Then
                                overallDetail.Side1Width += mull.Width
                            Else
                                overallDetail.Side2Width += mull.Width
                            End If
                        End If
                    Next
                    ' Windowsets that share a StartY are merged into one row, so one pair of lines
                    ' is drawn for each distinct StartY.
                    If dic.ContainsKey(Curve.StartY) Then
                        dic(Curve.StartY).Merge(overallDetail)
                    Else
                        dic.Add(Curve.StartY, overallDetail)
                    End If
                Next
                ' The corner offset comes from the first windowset and is added to both sides'
                ' spans and labels.
                Dim addOffsetv2 As Single = CSSharedFunctions.Corner_ReturnOverallFrameOffsetOnCorner(wndst)
                tmpinfo = ""
                addOffsetH = Offsets.LeftSideOffset
                addOffsetV = Offsets.RightSideOffset
                For Each p As KeyValuePair(Of Single, CornerUnitOverallDimensionLineDetailsCustom) In dic
                    tmpinfo = GetTipToTipDimensionLineText(p.Value.Side1Width + addOffsetH + addOffsetV + addOffsetv2, OveralldimType, DrawingSettings)
                    ' Example: start 0, width 900, offsets 20 and 30, corner offset 15 give a line
                    ' from -20 to 915 labelled 965; a higher StartY gives a smaller position
                    ' value.
                    AddDrawDimension(ExistingHorizontalLines, WidthDetailLines, p.Value.Side1StartX - addOffsetH, p.Value.Side1StartX + p.Value.Side1Width + addOffsetv2, 10000 - p.Key, tmpinfo, tip_settings.FontSize, tip_settings.FontFamily, tip_settings.Color)
                    tmpinfo = GetTipToTipDimensionLineText(p.Value.Side2Width + addOffsetV + addOffsetH + addOffsetv2, OveralldimType, DrawingSettings)
                    ' Side 2 mirrors side 1: it is anchored at Side2EndX, reaches left by the
                    ' width plus the corner offset, and reaches right by the right offset.
                    AddDrawDimension(ExistingHorizontalLines, WidthDetailLines, p.Value.Side2EndX - p.Value.Side2Width - addOffsetv2, p.Value.Side2EndX + addOffsetV, 10000 - p.Key, tmpinfo, tip_settings.FontSize, tip_settings.FontFamily, tip_settings.Color)
                Next
            End If
        End If
        If DrawingSettings.TipToTipDetails.ShowHeight Then
            ' The height follows the width pattern: the bottom offset goes below the lowest window
            ' StartY and the top offset above the highest EndY, and the line is skipped when both
            ' offsets are zero.
            overallDim = WndSet.Dimensions("Overall Frame Height")
            If overallDim IsNot Nothing AndAlso overallDim.Value > 0 Then
                addOffsetH = Offsets.BottomOffset
                addOffsetV = Offsets.TopOffset

                If addOffsetH <> 0 OrElse addOffsetV <> 0 Then
                    Dim StartY As Double = Double.MaxValue
                    Dim EndY As Double = Double.MinValue
                    For Each w As AWindow In WndSet.Windows
                        StartY = Math.Min(StartY, w.StartY)
                        EndY = Math.Max(EndY, w.EndY)
                    Next
                    If StartY < EndY Then
                        StartY -= addOffsetH
                        EndY += addOffsetV
                        ' As with width, negative offsets can invert the span, and then no height
                        ' line is added.
                        If StartY < EndY Then
                            tmpinfo = GetTipToTipDimensionLineText(overallDim.Value + addOffsetH + addOffsetV, OveralldimType, DrawingSettings)
                            ' Height lines go to the vertical list and the height detail list, and
                            ' use the same Single.MaxValue position argument as the single width
                            ' line.
                            AddDrawDimension(ExistingVerticalLines, HeightDetailLines, StartY, EndY, Single.MaxValue, tmpinfo, tip_settings.FontSize, tip_settings.FontFamily, tip_settings.Color)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Class
