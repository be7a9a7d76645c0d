' Adjusts drawing parameters for some window product types after the base drawing script has
' filled in its defaults. It also sends glass and DLO offset calculation through an external
' library class. GetProportionParameters lets the base class fill DrawingInfo.Parameters first. It
' then reads glass offsets from that collection and adds or overwrites proportion entries, so the
' base call must come first. The two offset methods ask library function 1013 whether to run the
' base logic, then always give the library a second pass over the result.
Imports System
Imports System.Math
Imports ZALDETIA.Data.Access
Imports ZALDETIA.Common.Extensions
Imports WeltaRia.SapphirePKServer
Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    ''' <summary>
    ''' Picks one of three product branches; windows of any other product type keep exactly what the
    ''' base class produced.
    ''' </summary>
    Public Overrides Sub GetProportionParameters(ByVal window As AWindow, ByRef DrawingInfo As DrawingInformation)
        ' Must run first, because the HS10 and HS17/TAB8 branches read glass offset and Proportion
        ' entries from DrawingInfo.Parameters after this call.
        MyBase.GetProportionParameters(window, DrawingInfo)
        ' Only HS10 units whose hinging answer is AFA get split left and right proportions; And
        ' evaluates both sides, so the hinging question is looked up for every window.
        If window.ProductType = ProductTypes.HS10 And CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging") = "AFA" Then
            Dim DLOOffset As Single
            Dim IDLOOffset As Single
            Dim ODLOOffset As Single
            Dim temp As Single
            DLOOffset = -1
            DLOOffset = window.Dimensions.GetDimensionValue("Custom Sash Split")
            ' A missing or non-positive custom split falls back to one third of the width, e.g. a
            ' width of 90 gives a split of 30.
            If DLOOffset <= 0 Then DLOOffset = window.Width / 3
            Dim OLeftSideGlassOffset As Single = DrawingInfo.Parameters("Glass Left Side Offset").FloatValue
            Dim ORightSideGlassOffset As Single = DrawingInfo.Parameters("Glass Right Side Offset").FloatValue
            Dim OLGToSplitterOffset As Single = DrawingInfo.Parameters("Distance Between Left Glass").FloatValue
            Dim ORGToSplitterOffset As Single = DrawingInfo.Parameters("Distance Between Right Glass").FloatValue
            ' temp is the width left for glass after removing the side and splitter allowances on
            ' both sides.
            temp = window.Width - OLeftSideGlassOffset - ORightSideGlassOffset - OLGToSplitterOffset - ORGToSplitterOffset
            ' The split is applied as a ratio of the full width to that glass width, then each
            ' side's own edge offset and half its splitter gap are added back. Example: width 90,
            ' split 30, side offsets 2 and gaps 1 give temp 84, a base of 28, and 30.5 for each
            ' side.
            Dim dOffsets As Single = DLOOffset / window.Width
            ODLOOffset = temp * dOffsets
            IDLOOffset = ODLOOffset + OLeftSideGlassOffset + OLGToSplitterOffset / 2.0!
            ODLOOffset = ODLOOffset + ORightSideGlassOffset + ORGToSplitterOffset / 2.0!

            ' While the right stile width stays 0, the stile correction below is skipped and the
            ' ratio results above are kept; the left stile width is fixed.
            Dim dRightStileWidth As Single = 0
            Dim dLeftStileWidth As Single = 28.46875
            Dim sPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style")
            Dim sSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Sash Material")
            ' Panel style decides the right stile width; regular stiles differ only by sash
            ' material.
            If sPanelStyle = "Regular Stiles" And sSashMaterial <> "Extruded" Then
                dRightStileWidth = 25.28125
            ElseIf sPanelStyle = "Regular Stiles" Then
                dRightStileWidth = 25.25
            ElseIf sPanelStyle = "Wide Stiles" Then
                dRightStileWidth = 22
            ElseIf window.SubUnits.Count > 0 AndAlso window.SubUnits(0).SubUnitName.Contains("Glass") = True Then
                Dim LSQ As String
                Dim RSQ As String
                Dim SplitMidRail As Single = 0
                Dim LSF As Single
                Dim LSC As String
                Dim RSF As Single = 0
                Dim RSC As String
                LSQ = CSSharedFunctions.GetQuestionCurrentBackEndValue(window.SubUnits(0), "Unit", "Specify Left Stile")
                RSQ = CSSharedFunctions.GetQuestionCurrentBackEndValue(window.SubUnits(0), "Unit", "Specify Right Stile")
                ' A wide left stile removes 1.625; a custom one removes its excess over 3
                ' (2.984375 + 0.015625), e.g. a custom value read by Frac2Num as 4.5 removes 1.5.
                ' Blank custom text removes nothing.
                If LSQ = "Wide Stile (4 9/16"")" Then
                    SplitMidRail = 1.625
                ElseIf LSQ = "Custom Left Stile" Then
                    ' The group and the question are both checked for Nothing before reading, so a
                    ' sub-unit lacking them removes nothing for that side.
                    If window.SubUnits(0).QuestionGroups("Unit") IsNot Nothing AndAlso window.SubUnits(0).QuestionGroups("Unit").Questions("Custom Left Stile") IsNot Nothing Then
                        LSC = window.SubUnits(0).QuestionGroups("Unit").Questions("Custom Left Stile").CurrentStringValue
                        If LSC <> "" Then
                            LSF = Frac2Num(LSC)
                            SplitMidRail = LSF - 2.984375 - 0.015625
                        End If
                    End If
                End If
                ' The right side follows the same rule as the left and accumulates into RSF.
                If RSQ = "Wide Stile (4 9/16"")" Then
                    RSF = 1.625
                ElseIf RSQ = "Custom Right Stile" Then
                    If window.SubUnits(0).QuestionGroups("Unit") IsNot Nothing AndAlso window.SubUnits(0).QuestionGroups("Unit").Questions("Custom Right Stile") IsNot Nothing Then
                        RSC = window.SubUnits(0).QuestionGroups("Unit").Questions("Custom Right Stile").CurrentStringValue
                        If RSC <> "" Then
                            RSF = Frac2Num(RSC)
                            RSF = RSF - 2.984375 - 0.015625
                        End If
                    End If
                End If

                ' Both reductions come off the base width for the sash material; large custom
                ' stiles can bring the result to zero or below, which skips the correction.
                If sSashMaterial <> "Extruded" Then
                    dRightStileWidth = 25.28125 - SplitMidRail - RSF
                Else
                    dRightStileWidth = 25.25 - SplitMidRail - RSF
                End If

            End If

            ' Reset so the width ratio does not carry into the stile correction.
            dOffsets = 0

            ' The left width is a positive constant, so this depends only on the right stile
            ' width. When it holds, the ratio results are replaced by the raw split plus the stile
            ' difference plus that side's edge offset and half its gap. Example: split 30, regular
            ' non-extruded stiles, left offset 2 and left gap 1 give 30 + 25.28125 - 28.46875 +
            ' 0.5 + 2 = 29.3125.
            If dRightStileWidth > 0 AndAlso dLeftStileWidth > 0 Then
                dOffsets = dRightStileWidth - dLeftStileWidth + OLGToSplitterOffset / 2 + OLeftSideGlassOffset
                IDLOOffset = DLOOffset + dOffsets
                dOffsets = dRightStileWidth - dLeftStileWidth + ORGToSplitterOffset / 2 + ORightSideGlassOffset
                ODLOOffset = DLOOffset + dOffsets
            End If
            ' Underscores become spaces, so the stored type is Width Split Proportion.
            DrawingInfo.Parameters.AddOrSetValue("Proportion Type", Replace("Width_Split_Proportion", "_", " "))

            DrawingInfo.Parameters.AddOrSetValue("Left Proportion", IDLOOffset)
            DrawingInfo.Parameters.AddOrSetValue("Right Proportion", ODLOOffset)
        ElseIf window.ProductType = ProductTypes.HS17 Or window.ProductType = ProductTypes.TAB8 Then
            ' Only existing Proportion and Proportion Type entries are adjusted; if either is
            ' absent, HS17 and TAB8 windows keep the base values.
            If Not DrawingInfo.Parameters("Proportion") Is Nothing AndAlso Not DrawingInfo.Parameters("Proportion Type") Is Nothing Then
                Select Case window.WindowType
                    Case WindowTypes.Multi_Glass_Upper_Sash_Only
                        DrawingInfo.Parameters("Proportion Type").StringValue = "Percent Glass" 'This value will match with the PresentationType table and will go with the value of GlassPercentage
                        If Not window.Dimensions("Custom Sash Split") Is Nothing Then
                            ' The custom split is a percentage stored as a fraction, e.g. 40
                            ' becomes 0.4; without the dimension the base Proportion is kept.
                            DrawingInfo.Parameters("Proportion").FloatValue = window.Dimensions("Custom Sash Split").Value / 100
                        End If
                    Case Else
                        Dim SillOffset As Single
                        Dim RailOffset As Single
                        Dim GlassOffset As Single
                        Dim SideOffset As Single
                        Dim SashSplit As Single
                        ' Each offset is read from the first of two parameter names that exists;
                        ' if neither exists it stays 0.
                        If Not DrawingInfo.Parameters("Glass Lower Sill Offset") Is Nothing Then
                            SillOffset = DrawingInfo.Parameters("Glass Lower Sill Offset").FloatValue
                        ElseIf Not DrawingInfo.Parameters("Lower Glass Sill Offset") Is Nothing Then
                            SillOffset = DrawingInfo.Parameters("Lower Glass Sill Offset").FloatValue
                        End If
                        If Not DrawingInfo.Parameters("Glass Upper Head Offset") Is Nothing Then
                            RailOffset = DrawingInfo.Parameters("Glass Upper Head Offset").FloatValue
                        ElseIf Not DrawingInfo.Parameters("Upper Glass Head Offset") Is Nothing Then
                            RailOffset = DrawingInfo.Parameters("Upper Glass Head Offset").FloatValue
                        End If
                        If Not DrawingInfo.Parameters("Distance Between Glass") Is Nothing Then
                            GlassOffset = DrawingInfo.Parameters("Distance Between Glass").FloatValue
                        End If
                        If Not DrawingInfo.Parameters("Glass Upper Side Offset") Is Nothing Then
                            SideOffset = DrawingInfo.Parameters("Glass Upper Side Offset").FloatValue
                        ElseIf Not DrawingInfo.Parameters("Upper Glass Side Offset") Is Nothing Then
                            SideOffset = DrawingInfo.Parameters("Upper Glass Side Offset").FloatValue
                        End If
                        DrawingInfo.Parameters("Proportion Type").StringValue = "Bottom Glass Height"
                        ' SashSplit is the percentage of the remaining glass height applied at the
                        ' end.
                        SashSplit = window.Dimensions.GetDimensionValue("Custom Sash Split")
                        Dim LO_Window As Window
                        LO_Window = window
                        ' Heights are measured against the tallest window in the same window set.
                        ' Switching needs a strictly greater height, so ties keep the window
                        ' already chosen.
                        If Not window.ParentWindowset Is Nothing Then
                            For Each tempwin As Window In window.ParentWindowset.Windows
                                If tempwin.Height > LO_Window.Height Then LO_Window = tempwin
                            Next
                        End If
                        ' For shapes not listed below, the rail offset is used as it is; the
                        ' shaped cases replace it with a value derived from the frame geometry and
                        ' the side offset, and missing frame dimensions count as 0.
                        Dim UpperRail As Single = RailOffset
                        Select Case LO_Window.WindowType
                            Case WindowTypes.Ellipse_Eyebrow_Left
                                Dim pFrameRad As Single
                                Dim pFrameXAxis As Single
                                Dim pFrameYAxis As Single
                                If Not LO_Window.Dimensions("Frame Y-Axis") Is Nothing Then pFrameYAxis = LO_Window.Dimensions("Frame Y-Axis").Value
                                If Not LO_Window.Dimensions("Frame Radius") Is Nothing Then pFrameRad = LO_Window.Dimensions("Frame Radius").Value
                                If Not LO_Window.Dimensions("Frame X-Axis") Is Nothing Then pFrameXAxis = LO_Window.Dimensions("Frame X-Axis").Value
                                ' Uses a circle of radius pFrameRad less the rail offset,
                                ' evaluated at a horizontal distance of the side offset plus the
                                ' X-axis.
                                UpperRail = CType(LO_Window.Height + pFrameYAxis - Math.Sqrt(Math.Pow(CType(pFrameRad - RailOffset, Double), 2) - Math.Pow(CType(SideOffset + pFrameXAxis, Double), 2)), Single)
                            Case WindowTypes.Arched_Gothic_1
                                Dim pFrameRad As Single
                                If Not LO_Window.Dimensions("Frame Radius") Is Nothing Then pFrameRad = LO_Window.Dimensions("Frame Radius").Value
                                ' Gothic arch: radius minus the circle's height at the side
                                ' offset, e.g. radius 20, rail 2 and side 6 give 20 - sqrt(324 -
                                ' 36) ≈ 3.03.
                                UpperRail = CType(pFrameRad - Math.Sqrt(Math.Pow(CType(pFrameRad - RailOffset, Double), 2) - Math.Pow(CType(SideOffset, Double), 2)), Single)
                            Case WindowTypes.Ellipse_Eyebrow_Center
                                Dim pFrameRad As Single
                                Dim pFrameYAxis As Single
                                Dim pFrameXAxis As Single
                                If Not LO_Window.Dimensions("Frame Y-Axis") Is Nothing Then pFrameYAxis = LO_Window.Dimensions("Frame Y-Axis").Value
                                If Not LO_Window.Dimensions("Frame Radius") Is Nothing Then pFrameRad = LO_Window.Dimensions("Frame Radius").Value
                                If Not LO_Window.Dimensions("Frame X-Axis") Is Nothing Then pFrameXAxis = LO_Window.Dimensions("Frame X-Axis").Value
                                UpperRail = CType(LO_Window.Height + pFrameYAxis - Math.Sqrt(Math.Pow(CType(pFrameRad - RailOffset, Double), 2) - Math.Pow(CType(pFrameXAxis, Double), 2)), Single)
                            Case WindowTypes.Triangle_Right
                                If Not LO_Window.Dimensions("Frame Short Side") Is Nothing Then
                                    ' Slope angle is the rise between the full height and the
                                    ' short side over the full width, rounded to Single. The rail
                                    ' offset is divided by its cosine, and the side offset adds
                                    ' its rise along the slope.
                                    Dim pAngle As Double = CSng(Math.Atan(((LO_Window.Height - LO_Window.Dimensions("Frame Short Side").Value) / LO_Window.Width)))
                                    UpperRail = CType(RailOffset / Math.Cos(pAngle) + (SideOffset) * Math.Tan(pAngle), Single)
                                End If
                            Case WindowTypes.Triangle_Centered
                                If Not LO_Window.Dimensions("Frame Short Side") Is Nothing Then
                                    ' A centred triangle rises over half the width, and no
                                    ' side-offset term is added.
                                    Dim pAngle As Double = CSng(Math.Atan(((LO_Window.Height - LO_Window.Dimensions("Frame Short Side").Value) / (LO_Window.Width / 2))))
                                    UpperRail = CType(RailOffset / Math.Cos(pAngle), Single)
                                End If
                        End Select
                        ' Proportion is the percentage of the remaining glass height, e.g. height
                        ' 60, sill 3, upper rail 3, gap 2 and split 50 give 52 × 0.5 = 26.
                        DrawingInfo.Parameters("Proportion").FloatValue = (LO_Window.Height - SillOffset - UpperRail - GlassOffset) * (SashSplit / 100)
                End Select
            End If
        ElseIf window.ProductType = ProductTypes.HS39 Then
            Dim HingingAddition As String
            HingingAddition = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging")
            Dim FixedWidthAdjust As Single = 0
            ' Only SAAS and ASSA hinging shift the flanker width; any other answer leaves the base
            ' parameters untouched.
            Select Case HingingAddition
                Case "SAAS"
                    FixedWidthAdjust = 0.5 'Scoot Right
                Case "ASSA"
                    FixedWidthAdjust = -0.5 'Scoot Left
            End Select
            ' Flanker width is a quarter of the width after removing 10.375, then shifted, e.g.
            ' width 90 with SAAS gives 19.90625 + 0.5 = 20.40625.
            If FixedWidthAdjust <> 0 Then DrawingInfo.Parameters.AddOrSetValue("Flanker Glass Width", CSng(((window.Width - 10.375) / 4) + FixedWidthAdjust))
        End If
    End Sub


    Public Overrides Sub GetGlassOffsetParameters(ByVal window As AWindow, ByRef DrawingInfo As DrawingInformation)
        ' The library function decides whether the base glass offsets are calculated; a Nothing
        ' result converts to False and skips the base call.
        If CType(LibraryObject.RunPKLibraryClassFunction(1013, "DrawingOverrideFunctions", "GetGlassOffsetParameters", New Object() {window, DrawingInfo}), Boolean) Then
            MyBase.GetGlassOffsetParameters(window, DrawingInfo)
        End If


        ' Runs whether or not the base ran, so the library always gets the final pass over the
        ' glass offsets; its return value is ignored.
        LibraryObject.RunPKLibraryClassFunction(1013, "DrawingOverrideFunctions", "OverrideGlassOffsetParameters", New Object() {window, DrawingInfo})
    End Sub

    Public Overrides Sub GetDLOOffsetParameters(ByVal window As AWindow, ByRef DrawingInfo As DrawingInformation)

        ' Same two-step gate as the glass offsets: a True result lets the base DLO offsets be
        ' computed first.
        If CType(LibraryObject.RunPKLibraryClassFunction(1013, "DrawingOverrideFunctions", "GetDLOOffsetParameters", New Object() {window, DrawingInfo}), Boolean) Then
            MyBase.GetDLOOffsetParameters(window, DrawingInfo)
        End If

        ' Always called last, so any library adjustment lands on top of the base values or
        ' replaces the skipped ones.
        LibraryObject.RunPKLibraryClassFunction(1013, "DrawingOverrideFunctions", "OverrideDLOOffsetParameters", New Object() {window, DrawingInfo})
    End Sub

End Class
