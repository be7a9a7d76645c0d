' Picks the name of the wood production line that builds one assembly of a window or door
' configuration and returns it as a string. The function first reads the product name, the series
' and many configuration answers and flags. It then takes one of three branches: non-VistaLuxe
' products are routed by product name, the VistaLuxe AL series gets its own line, and VistaLuxe
' with the CGI myQ cases is routed with an oversized-glass check. After that, a fixed run of
' overrides for component parts, glass, other shapes and screens follows, and each later match
' replaces the earlier result. Transom cases also consult the attribute table and the wrapping
' line of the first multi-level BOM entry.
Option Explicit On

#If CONFIG <> "PDM" Then

Imports ZALDETIA.Tools.Debug
Imports ZALDETIA.Labels
Imports WeltaRia
Imports Excel = Microsoft.Office.Interop.Excel
Imports ZALDETIA.Order
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports WeltaRia.Interface

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Wood Methods"
    ''' <summary>
    ''' The same oWindow can give different lines for different strAssemblyName values, for example
    ''' "Bottom Sash" and "Top Sash" of a radius double hung.
    ''' </summary>
    Public Function GetProductionLine_Units_Wood(ByVal oWindow As AWindow, ByVal strAssemblyName As String) As String

        ' Returned unchanged, as an empty string, when no product case, series branch or override
        ' assigns a line, for example a "Direct Set" product outside the Vivante series that no
        ' override matches.
        Dim strProductionLine As String = ""

        Dim strProduct As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim bIsRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        Dim bIsGeometric As Boolean = CSSharedFunctions.CC_IsGeometric(oWindow)
        Dim bisRadInSquareOut As Boolean = CSSharedFunctions.CC_IsRadiusInSquareOut(oWindow)
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim bIsVistaLuxeWoodCore As Boolean = CSSharedFunctions.CC_IsVistaLuxeWoodCore(oWindow)
        Dim bIsDirectSet As Boolean = CSSharedFunctions.CC_IsDirectSet(oWindow)
        Dim bIsComponentPartsPDLKit As Boolean = CSSharedFunctions.CC_IsComponentPartsPDLKit(oWindow)
        Dim strPDLKitItem As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
        Dim strMyWindowType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen")
        Dim strComponentPartType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")

        ' This is an exact comparison, so "VistaLuxe Collection AL" does not count here, while the
        ' branch test below uses StartsWith.
        Dim bIsVistaLuxeCollection As Boolean = oWindow.SeriesName.ToString = "VistaLuxe Collection"

        Dim bIsSlidingProduct = strProduct = "Single Sliding Window" Or strProduct = "Double Sliding Window" Or _
                                     strProduct = "Triple Sliding Window" Or strProduct = "Quad Sliding Window"

        Dim bIsSlidingWindow As Boolean = bIsVistaLuxeCollection And bIsSlidingProduct

        Dim bIsStandAloneComponentPartsWoodPart As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(oWindow)
        Dim bIsStandAloneComponentPartsAluminumExtrusion As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(oWindow)
        Dim bIsStandAloneComponentPartsScreen As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(oWindow)
        Dim bIsStandAloneComponentPartsPanelInsert As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(oWindow)
        Dim bIsCGIPimaLXMyQProduct As Boolean = CSSharedFunctions.CC_IsCGImyQ(oWindow)
        Dim bIsCGIMyQPanelOnly As Boolean = CSSharedFunctions.CC_IsCGImyQPanelOnly(oWindow)
        Dim strComponentProfile As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Profile")
        Dim strRadiusCasingDS As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Radius Blind Stop/Casing")

        If CSSharedFunctions.CC_IsFieldService(oWindow) Then
            ' For field service orders the replacement item takes the place of the unit type, so
            ' the "Sash Only" and "Screen Only" checks below read that answer instead.
            strPDLKitItem = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item")
        End If

        ' VistaLuxe series enter this branch only as complementary products. CGI myQ sash
        ' assemblies and myQ panel-only units go to the VistaLuxe branch even when they come from
        ' other series.
        If (Not oWindow.SeriesName.StartsWith("VistaLuxe Collection") Or CSSharedFunctions.CC_IsComplementaryProducts(oWindow)) And _
                                    Not (bIsCGIPimaLXMyQProduct And strAssemblyName.Contains("Sash")) And _
        Not bIsCGIMyQPanelOnly Then
            Select Case strProduct
                Case "Tilt-Turn", "Tilt-Turn Picture", "Tilt-Turn Transom"
                    strProductionLine = "Tilt-Turn Assembly"
                Case "Casement", "Awnings", "Casement/Awning Picture", "Casement Bay", "Casement Bow", "French Casement", "Inswing Casement", "Inswing French Casement"

                    If oWindow.SeriesName = "Vivante Windows and Doors" Then
                        strProductionLine = "Fort Collins Window and Door Assembly"
                    Else
                        ' And binds tighter than Or, so geometric and radius-head units always
                        ' qualify. Radius-in/square-out units qualify only for sash, rail, stile,
                        ' glazing bead or glass assemblies, so their "Frame" goes to Casement
                        ' Assembly.
                        Dim bRadiusCheck As Boolean = bIsGeometric Or bIsRadiusHead Or _
                           bisRadInSquareOut And (strAssemblyName = "Sash" Or strAssemblyName.Contains("Rail") Or strAssemblyName.Contains("Stile") Or strAssemblyName.Contains("Glazing Bead") Or strAssemblyName = "Glass")
                        ' Catches the unit-level sash-only kit of a radius-in/square-out casement,
                        ' and the value 1 acts as True in the Or below.
                        Dim ComponentPartsCheck As Integer = If(bisRadInSquareOut = True AndAlso strAssemblyName = "Unit" AndAlso strPDLKitItem = "Sash Only", 1, 0)
                        If bRadiusCheck Or ComponentPartsCheck Then
                            strProductionLine = "Radius and Direct Set Assembly"
                        Else
                            strProductionLine = "Casement Assembly"
                        End If
                    End If
                Case "Double Hung", "Sliders", "Single Hung", "Single Slider", "Triple Sliders", "Double Hung Bay", "Single Hung Bay", "Double/Single Hung Studio", "Sash Kits", "Pocket Window", "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window", _
                     "Double Hung Studio", "Single Hung Studio"

                    ' As in the casement case, radius-in/square-out counts here only for the "Top
                    ' Sash" assembly, while geometric and radius-head units qualify for any
                    ' assembly.
                    Dim bRadiusCheck As Boolean = bIsGeometric Or bIsRadiusHead Or _
                    bisRadInSquareOut And strAssemblyName = "Top Sash"
                    Dim bArchCheck As Boolean = oWindow.SeriesName = "Heritage Series" AndAlso strRadiusCasingDS = "Yes"

                    If bRadiusCheck Or bArchCheck Then
                        strProductionLine = "Radius and Direct Set Assembly"
                        ' Even on a radius or arched unit, the bottom sash is routed to the
                        ' regular double hung line.
                        If strAssemblyName = "Bottom Sash" Then strProductionLine = "Double Hung Assembly"
                    ElseIf strUnitType = "#916" Or bIsSlidingWindow Then
                        strProductionLine = "Sliding Window Assembly"
                    Else
                        strProductionLine = "Double Hung Assembly"
                    End If
                Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                    strProductionLine = "Sliding Patio Door Assembly"
                Case "Exterior Swinging Door", "Commercial Swinging Door", "Pivot Door"
                    If oWindow.SeriesName = "Vivante Windows and Doors" Then
                        strProductionLine = "Fort Collins Window and Door Assembly"
                    Else
                        If bIsGeometric Or bIsRadiusHead Then
                            ' For geometric or radius-head doors, only a component part kit whose
                            ' part type is glazing bead goes to radius direct set, and every other
                            ' assembly goes to Radius Door Assembly.
                            If strPDLKitItem = "Component Part Kit" AndAlso strComponentPartType = "Glazing Bead" Then
                                strProductionLine = "Radius and Direct Set Assembly"
                            Else
                                strProductionLine = "Radius Door Assembly"
                            End If
                        Else
                            strProductionLine = "Exterior Door Assembly"
                        End If
                    End If
                Case "Folding Door", "Folding Window"
                    strProductionLine = "Folding Door Assembly"
                Case "Direct Set"
                    If oWindow.SeriesName = "Vivante Windows and Doors" Then
                        strProductionLine = "Fort Collins Window and Door Assembly"
                    End If
                Case "Multi Slide Door", "Lift and Slide Door"
                    strProductionLine = "MultiSlide Door Assembly"
                Case "Swinging Door Transom", "Sliding Door Transom", "Double/Single Hung Transom", "Casement/Awning Transom"
                    If Not bIsGeometric And Not bIsRadiusHead Then
                        ' Sash-like parts take the sash work center from the attribute table, and
                        ' glass counts as sash-like only when the unit is not direct set.
                        If strAssemblyName.Contains("Sash") Or strAssemblyName.Contains("Panel") Or strPDLKitItem = "Sash Only" Or strAssemblyName.Contains("Rail") Or strAssemblyName.Contains("Stile") Or strAssemblyName.Contains("Glazing Bead") Or (strAssemblyName.Contains("Glass") And Not bIsDirectSet) Then
                            strProductionLine = GetTransomWorkCenterFromAttributeTable(oWindow, "Sash")
                        ElseIf strAssemblyName = "Glass" And bIsDirectSet And strProduct = "Sliding Door Transom" Then
                            strProductionLine = GetTransomWorkCenterFromAttributeTable(oWindow, "Frame")
                            If oWindow.MultiLevelBOM IsNot Nothing Then
                                If oWindow.MultiLevelBOM.Count > 0 Then
                                    If Not oWindow.MultiLevelBOM(0) Is Nothing Then
                                        Dim strWrappingProdLine As String = GetProductionLine_Wrapping_Wood(oWindow.ParentCommon, oWindow.MultiLevelBOM(0))
                                        ' Only the pair swing door transom and sliding patio door
                                        ' is swapped, so this glass follows the patio door it is
                                        ' wrapped in.
                                        If strProductionLine = "Swing Door Transom Assembly" And strWrappingProdLine = "Sliding Patio Door Assembly" Then
                                            strProductionLine = strWrappingProdLine
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Frames and all remaining transom assemblies use the frame work
                            ' center.
                            strProductionLine = GetTransomWorkCenterFromAttributeTable(oWindow, "Frame")
                            If oWindow.MultiLevelBOM IsNot Nothing AndAlso oWindow.MultiLevelBOM.Count > 0 AndAlso oWindow.MultiLevelBOM(0) IsNot Nothing Then
                                Dim strWrappingProdLine As String = GetProductionLine_Wrapping_Wood(oWindow.ParentCommon, oWindow.MultiLevelBOM(0))
                                'Defect 4942
                                Dim strFinishColor As String = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior").Finish
                                Dim bIsOnDevServer As Boolean = CC_IsUserOnDevServer(oWindow)
                                Dim bIsOnTestServer As Boolean = CC_IsUserOnTestServer(oWindow)
                                ' The line is replaced only when CheckIfMullBeforePaintFrame is
                                ' true and the user is on the dev or test server.
                                If CheckIfMullBeforePaintFrame(oWindow) And (bIsOnDevServer Or bIsOnTestServer) Then
                                    strProductionLine = "Exterior Door Assembly"
                                End If
                            End If
                        End If
                    Else
                        ' Every geometric or radius-head transom lands here, whatever the
                        ' assembly.
                        strProductionLine = "Radius and Direct Set Assembly"
                    End If
                    ' This runs after the inner decisions, so Vivante transoms go to Fort Collins
                    ' even when they are radius.
                    If oWindow.SeriesName = "Vivante Windows and Doors" Then
                        strProductionLine = "Fort Collins Window and Door Assembly"
                    End If
                Case "Casement/Awning Corner Units"
                    strProductionLine = "Radius and Direct Set Assembly"
            End Select
        ElseIf oWindow.SeriesName = "VistaLuxe Collection AL" Then
            strProductionLine = "VistaLuxe AL Assembly"
        ElseIf oWindow.SeriesName = "VistaLuxe Collection" Or (bIsCGIPimaLXMyQProduct And strAssemblyName.Contains("Sash")) Or bIsCGIMyQPanelOnly Then
            Dim strWallThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type")
            If bIsVistaLuxeWoodCore Then
                strProductionLine = "Radius and Direct Set Assembly"
            Else
                ' The test parses as an exterior swinging door, or a swinging door transom whose
                ' frame type is not "Direct Set". A direct-set transom therefore falls to the
                ' window assembly line.
                If (strProduct = "Exterior Swinging Door" Or strProduct = "Swinging Door Transom" And Not strWallThickness = "Direct Set") Then
                    strProductionLine = "VistaLuxe Door Assembly"
                ElseIf strProduct = "Multi Slide Door" Then
                    strProductionLine = "MultiSlide Door Assembly"
                Else
                    strProductionLine = "VistaLuxe Window Assembly"
                End If
            End If

            ' Radius results, multi slide doors, exterior swinging doors and swinging door
            ' transoms skip the oversize check.
            If strProductionLine <> "Radius and Direct Set Assembly" Then
                If strProduct <> "Multi Slide Door" And strProduct <> "Exterior Swinging Door" And strProduct <> "Swinging Door Transom" Then
                    Dim bIsOversized As Boolean = False

                    Dim papglassa As WindowList = GetGlassSubAssemblies(oWindow)
                    For Each papglass As Window In papglassa
                        ' Because And binds tighter than Or, the test reduces to either glass side
                        ' being above 94.25. For example, 50 x 95 is oversized, while 94 x 94 and
                        ' 46 x 94.25 are not, and one oversized glass is enough to mark the unit.
                        If papglass.Width > 46.25 And papglass.Height > 94.25 Or _
                           papglass.Height > 46.25 And papglass.Width > 94.25 Or _
                           papglass.Width > 94.25 Or papglass.Height > 94.25 Then
                            bIsOversized = True
                        End If
                    Next
                    If bIsOversized Then
                        strProductionLine = "Bradedor VistaLuxe Oversized"
                    End If
                End If
            End If
        End If

        ' These overrides run in this order whichever branch was taken, and each match replaces
        ' what was set before, so the last one that applies wins.
        If bIsComponentPartsPDLKit Then
            strProductionLine = "Bradedor PDL"
        End If
        ' FORGENT wood parts are kept out of bundling so they can go to Manawa below, while
        ' aluminium extrusions are bundled whatever their profile.
        If (bIsStandAloneComponentPartsWoodPart Or bIsStandAloneComponentPartsAluminumExtrusion) And Not strComponentProfile.StartsWith("FORGENT") Then
            strProductionLine = "Bradedor Bundling"
        End If

        ' This comes after bundling, so a panel insert that is also flagged as a wood part or
        ' extrusion ends at Exterior Door Assembly unless a later override matches.
        If bIsStandAloneComponentPartsPanelInsert Then
            strProductionLine = "Exterior Door Assembly"  '#1512
        End If
        If bIsStandAloneComponentPartsWoodPart AndAlso strComponentProfile.StartsWith("FORGENT") Then
            strProductionLine = "Manawa"
        End If

        ' Standalone glass component parts replace every line set so far.
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then
            strProductionLine = "Bradedor Glass"
        End If
        ' Other shapes override all earlier results, except the screen handling below.
        If CSSharedFunctions.CC_IsOtherShape(oWindow) Then 'Defect #5103
            strProductionLine = "Radius and Direct Set Assembly"
        End If
        ' Screens run last and read the line computed so far. A retractable screen keeps the
        ' sliding line only when the unit itself was routed there, and a standalone " Sliding
        ' Window Retractable Screen" component always does. All other screens go to Loose Screens.
        If bIsStandAloneComponentPartsScreen Or strPDLKitItem = "Screen Only" Then
            Dim strComponentProduct As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product")
            If strComponentProduct.EndsWith(" Sliding Window Retractable Screen") Or (strProductionLine = "Sliding Window Assembly" And strMyWindowType = "Retractable Screen") Then
                strProductionLine = "Sliding Window Assembly"
            Else
                strProductionLine = "Loose Screens"
            End If
        End If

        Return strProductionLine

    End Function

#End Region

End Class
#End If
