' Adds this product line's extra drawing on top of the base drawing pass. The indexed and
' sectioned overrides let the base class draw first and then call CommonDrawMe_Combined, which
' measures the units and offsets an operation section when an operating door or window is present.
' It then runs a fixed chain of detail passes, tags layers on the dev server, renames two frame
' layer names, and finishes with the QA display-name passes. DrawCustomPanelDetails replaces glass
' with "?" labels for custom panel styles and clears grille layers. The grille-bar overrides route
' each bar through an empty hook before the base call.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports WeltaRiaLogic
Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Controls.RenderControl.Primes
Imports System.Math
Imports System.Drawing
Imports System.Collections.Generic

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    ''' <summary>
    ''' Shared finishing pass for the indexed and sectioned draws; the operation-section offset is
    ''' computed only when some window is an operating door or window, while the later detail passes
    ''' always run.
    ''' </summary>
    Private Sub CommonDrawMe_Combined(ByVal SourceCommon As AVSACommon)

        ' Later code reads Windows(0) to seed the bounding box, so an empty collection must leave
        ' here.
        If SourceCommon.Windows.Count = 0 Then Exit Sub

        Dim IsOperatingDoorWindow As Boolean = False
        For Each oWin As Window In SourceCommon.Windows
            ' Or evaluates all four checks, and the loop stops at the first window that matches
            ' any of them.
            If CC_IsFoldingDoorOrWindow(oWin) Or CC_IsExteriorDoor(oWin) Or CC_IsInteriorSwingingDoor(oWin) Or CC_IsPivotDoor(oWin) Then
                IsOperatingDoorWindow = True
            End If
            If IsOperatingDoorWindow Then Exit For
        Next


        If IsOperatingDoorWindow Then
            ' The bounding box is seeded from the first window and widened by every window's start
            ' and far edges.
            Dim minX As Single = CSng(SourceCommon.Windows(0).StartX)
            Dim minY As Single = CSng(SourceCommon.Windows(0).StartY)
            Dim maxX As Single = CSng(SourceCommon.Windows(0).StartX + SourceCommon.Windows(0).Width)
            Dim maxY As Single = CSng(SourceCommon.Windows(0).StartY + SourceCommon.Windows(0).Height)
            For Each oWin As Window In SourceCommon.Windows
                If minX > oWin.StartX Then minX = CSng(oWin.StartX)
                If minY > oWin.StartY Then minY = CSng(oWin.StartY)
                If maxX < oWin.StartX + oWin.Width Then maxX = CSng(oWin.StartX + oWin.Width)
                If maxY < oWin.StartY + oWin.Height Then maxY = CSng(oWin.StartY + oWin.Height)
            Next
            Dim charHeight As Single
            ' Text height starts at 5% of the larger box side and is then scaled by 2.25 and 1.2.
            ' For example, a 100 x 60 box gives 5, then 11.25, then 13.5.
            If (maxX - minX) > (maxY - minY) Then
                charHeight = CSng((maxX - minX) * 0.05)
            Else
                charHeight = CSng((maxY - minY) * 0.05)
            End If
            charHeight = CSng(charHeight + charHeight * 1.25)
            'moves it a little lower
            charHeight = CSng(charHeight + charHeight * 0.2)

            ' Angle in degrees, fed to Sin below; folding and pivot doors raise it to 20 or 30.
            Dim spacing As Single = 15 'there is an increased spacing for folding windows

            ' Not reset per window, so the last window that assigns a radius decides the value
            ' used after the loop.
            Dim radius As Single = 0
            Dim activeQuestion As Question = Nothing
            For Each oWin As Window In SourceCommon.Windows
                ' If the window has no "Unit" group, activeQuestion still holds the Swing
                ' Orientation question set here, and the Inswing test further down then applies to
                ' that answer.
                activeQuestion = Nothing
                If Not oWin.QuestionGroups("Unit Type") Is Nothing Then
                    activeQuestion = oWin.QuestionGroups("Unit Type").Questions("Swing Orientation")
                End If

                If Not activeQuestion Is Nothing AndAlso _
                 activeQuestion.CurrentAnswerBackendName = "Inswing" Then
                    ' Radius is one door leaf's width. For example, an Entry_Double 72 wide gives
                    ' 36; other product types leave radius unchanged.
                    Select Case oWin.ProductType
                        Case ProductTypes.Entry_Single
                            radius = CSng(oWin.Width)
                        Case ProductTypes.Entry_Double
                            radius = CSng(oWin.Width / 2)
                        Case ProductTypes.Entry_Triple
                            radius = CSng(oWin.Width / 3)
                        Case ProductTypes.Entry_Quad
                            radius = CSng(oWin.Width / 4)
                    End Select
                End If

                If Not oWin.QuestionGroups("Unit") Is Nothing Then
                    activeQuestion = oWin.QuestionGroups("Unit").Questions("Operation")
                End If

                If Not activeQuestion Is Nothing Then
                    If activeQuestion.CurrentAnswerBackendName = "Inswing" Then
                        Dim Panelgrills As Single = 0
                        ' Panelgrills stays 0 without a parent window set or its "Number of Panels
                        ' Wide" question, which also guards the divisions below.
                        If Not oWin.ParentWindowset Is Nothing AndAlso _
                           Not oWin.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then Panelgrills = CSng(oWin.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
                        ' For folding and pivot doors, radius is one panel's width. With no panel
                        ' count, both radius and spacing keep their earlier values.
                        If CC_IsFoldingDoorOrWindow(oWin) Then
                            If Panelgrills > 0 Then
                                radius = CSng(oWin.Width / Panelgrills)
                                spacing = 20
                            End If
                        ElseIf CC_IsPivotDoor(oWin) Then
                            If Panelgrills > 0 Then
                                radius = CSng(oWin.Width / Panelgrills)
                                spacing = 30
                            End If
                        End If

                    End If
                End If

            Next


            ' The added height is the drop of the swing arc at the spacing angle. For example,
            ' radius 36 and spacing 15 give 36 x sin(15°) ≈ 9.32.
            If radius > 0 Then
                charHeight = CSng(charHeight + radius * Sin(spacing * PI / 180))
            End If

            ' charHeight is passed negated, so a larger swing or box pushes the operation section
            ' further by that amount.
            DrawOperationSection(SourceCommon, 5, CSng(-charHeight))

        End If


        ' These passes run in this order for every non-empty common, whether or not an operating
        ' door was found.
        DrawCustomPanelDetails(SourceCommon)
        DrawUnitDesignation(SourceCommon)
        DrawMullInfo(SourceCommon)
        DrawSubUnitDesignation(SourceCommon)
        DrawPanelSashDesignation(SourceCommon)
        DrawSpecialPatternDesignation(SourceCommon)
        DrawCustomShapeDesignation(SourceCommon)
        DrawOtherDesignation(SourceCommon)
        DrawComponentImage(SourceCommon)
        DrawCornerSection(SourceCommon)
        DrawHandleLocation(SourceCommon)
        DrawApprovalDesignation(SourceCommon)
        DrawCGIMyQ(SourceCommon)
        DrawNewBayBowDimensionLines(SourceCommon)
        UpdateStileAndRailGrilleDrawOrder(SourceCommon)
        ' Only windows for which CC_IsUserOnDevServer is true get the indicator and subunit-name
        ' tags.
        For Each Win As AWindow In SourceCommon.Windows
            If CC_IsUserOnDevServer(Win) Then
                AddCustomDrawingInformation(Win)
            End If
        Next


        'FIX:Scaled to FULL RENDER in some cases where the Rendercontrol should be in FULL RENDER FALSE.
        For Each oWin As AWindow In SourceCommon.Windows
            ' The layer name is checked for Nothing before the string comparisons.
            For Each oCont As LayerContainer In oWin.oPC.oLayers
                If oCont.sLayerName IsNot Nothing AndAlso (oCont.sLayerName = "Inside Of Frame" Or oCont.sLayerName = "Inside Frame") Then
                    oCont.sLayerName = "Additional Detail"
                End If
            Next
        Next


        'call this function at the end of your CommonDraw function
        ChangeQADisplayNames(SourceCommon)
        ' Runs after ChangeQADisplayNames, which keeps the existing "call at the end" order.
        AppendQADisplayNames(SourceCommon)


    End Sub

    ''' <summary>
    ''' Writes the window's VisualIndicator and SubUnitName into every one of its layers, then
    ''' recurses depth-first into each subunit. AddOrUpdate lets repeated draws overwrite the
    ''' entries instead of failing.
    ''' </summary>
    Private Sub AddCustomDrawingInformation(ByRef window As AWindow)
        For Each layer As LayerContainer In window.oPC.oLayers
            layer.AddOrUpdateCustomDrawingInformation("VisualIndicator", window.VisualIndicator)
            layer.AddOrUpdateCustomDrawingInformation("SubUnitName", window.SubUnitName)
        Next

        For Each subunit As AWindow In window.SubUnits
            AddCustomDrawingInformation(subunit)
        Next
    End Sub

    ''' <summary>
    ''' Only forwards to the base class for non-empty commons; CommonDrawMe_Combined is not called
    ''' on this path.
    ''' </summary>
    Public Overrides Sub CommonDrawMe(ByVal SourceCommon As AVSACommon)

        If SourceCommon.Windows.Count = 0 Then Exit Sub


        MyBase.CommonDrawMe(SourceCommon)


    End Sub

    ''' <summary>
    ''' Order: base drawing first, then visual indicators set through the library call on the first
    ''' window set's parent group, then the combined finishing pass, and casing last.
    ''' </summary>
    Public Overrides Sub IndexedCommonDrawMe(ByVal SourceCommon As AVSACommon, ByVal DrawSection As Integer)
        MyBase.IndexedCommonDrawMe(SourceCommon, DrawSection)
        ' AndAlso short-circuits, so the first window set is indexed only when one exists and is
        ' non-null.
        If SourceCommon.WindowSets.Count > 0 AndAlso SourceCommon.WindowSets(0) IsNot Nothing AndAlso SourceCommon.WindowSets(0).ParentWindowGroup IsNot Nothing Then
            LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "SetVisualIndicators_Milenix", New Object() {SourceCommon.WindowSets(0).ParentWindowGroup})
        End If
        CommonDrawMe_Combined(SourceCommon)
        DrawCasing(SourceCommon)
    End Sub


    ''' <summary>
    ''' Unlike the indexed path, this one sets no visual indicators and draws no casing.
    ''' </summary>
    Public Overrides Sub SectionedCommonDrawMe(ByVal SourceCommon As AVSACommon, ByVal DrawSection As DrawingSection)
        MyBase.SectionedCommonDrawMe(SourceCommon, DrawSection)
        CommonDrawMe_Combined(SourceCommon)
    End Sub

#Region "Grille Bars"
    ''' <summary>
    ''' The three grille-bar overrides each call CombinedDrawGrilleBar before the matching base
    ''' method.
    ''' </summary>
    Public Overrides Sub DrawGrilleBar(ByVal bar As GrilleBar, ByVal app As AGrilleApp, ByVal pat As AGrillePattern)
        CombinedDrawGrilleBar(bar)
        MyBase.DrawGrilleBar(bar, app, pat)
    End Sub

    Public Overrides Sub IndexedDrawGrilleBar(ByVal bar As GrilleBar, ByVal app As AGrilleApp, ByVal pat As AGrillePattern, ByVal DrawSection As Integer)
        CombinedDrawGrilleBar(bar)
        MyBase.IndexedDrawGrilleBar(bar, app, pat, DrawSection)
    End Sub

    Public Overrides Sub SectionedDrawGrilleBar(ByVal bar As GrilleBar, ByVal app As AGrilleApp, ByVal pat As AGrillePattern, ByVal DrawSection As DrawingSection)
        CombinedDrawGrilleBar(bar)
        MyBase.SectionedDrawGrilleBar(bar, app, pat, DrawSection)
    End Sub

    ''' <summary>
    ''' Has an empty body, so the grille overrides currently behave exactly like the base calls.
    ''' </summary>
    Private Sub CombinedDrawGrilleBar(ByVal bar As GrilleBar)
    End Sub
#End Region

    ''' <summary>
    ''' For custom panel styles, puts a 60-size black Arial "?" over each panel in place of glass
    ''' and hinge detail. Grille layers are then cleared for custom styles and for fiberglass Deluxe
    ''' SDL units.
    ''' </summary>
    Private Sub DrawCustomPanelDetails(ByVal SourceCommon As VSACommon)
        For Each oWin As AWindow In SourceCommon.Windows

            'Unit Type questions
            Dim GetPanelStyle As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Panel Style", True, "")
            Dim GetPanelType As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Panel Type", True, "")
            Dim SashMaterial As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Sash Material", True, "")

            If GetPanelStyle.StartsWith("Custom Panel Style") Then
                Dim TotalPanels As Integer = 0
                ' CInt rounds the float answer; TotalPanels stays 0 without a parent window set or
                ' the question.
                If Not oWin.ParentWindowset Is Nothing AndAlso Not oWin.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then TotalPanels = CInt(oWin.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
                Dim GetHinge As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Hinging", True, "")

                'Check to see if there are subunits
                Dim SubUnits As WindowList = oWin.SubUnits.GetByType(SubUnitTypes.sdtSashPanel)
                ' When sash-panel subunits exist, each one gets its own label, and the panel count
                ' and hinging are not used.
                If SubUnits.Count > 0 Then
                    For Each oUnit As AWindow In SubUnits
                        'If hinges are shaded clear the layers
                        For Each x As Window In CommonConstants.FindSubUnits(oUnit, "")
                            If Not x.SubUnitType = SubUnitTypes.sdtSashPanel Then
                                x.oPC.oLayers.Clear()
                            End If
                        Next
                        Dim newLayer As LayerContainer = New LayerContainer("Custom Panel Label")
                        ' Start and end points coincide at the subunit's horizontal centre and 70%
                        ' of its height, so with ShowLines off only the "?" text shows.
                        Dim customText As DrawDimensionLine = New DrawDimensionLine(CSng(oUnit.StartX + (oUnit.Width / 2)), CSng(oUnit.StartY + (oUnit.Height * 0.7)), CSng(oUnit.StartX + (oUnit.Width / 2)), CSng(oUnit.StartY + (oUnit.Height * 0.7)), 0, "?", 60, Color.Black, "Arial", 1, DimensionOrientation.Vertical)
                        customText.ShowLines = False
                        newLayer.AddPrime(customText)
                        oUnit.oPC.AddLayer(newLayer)
                    Next
                Else
                    ' With no panel count, the window keeps its glass layers and no labels are
                    ' added.
                    If TotalPanels > 0 Then
                        Dim layerContainerList As New List(Of LayerContainer)
                        ' Matches are collected first and removed afterwards, because removing
                        ' from oLayers while enumerating it would invalidate the loop.
                        For Each layerContainer As LayerContainer In oWin.oPC.oLayers
                            Select Case layerContainer.sLayerName
                                Case "Glass Labels", "Glass", "Left Glass", "Right Glass", "Center Glass", "Daylight Opening", "Left Daylight Opening", "Right Daylight Opening", "Center Daylight Opening"
                                    layerContainerList.Add(layerContainer)
                            End Select
                        Next
                        For Each layer As LayerContainer In layerContainerList
                            oWin.oPC.oLayers.Remove(layer)
                        Next

                        'If swings are shaded, clear the layers
                        For Each x As Window In oWin.SubUnits.GetByType(SubUnitTypes.sdtGlassPanel)
                            x.oPC.oLayers.Clear()
                        Next

                        Dim newLayer As LayerContainer = New LayerContainer("Custom Panel Label")
                        For Counter As Integer = 1 To TotalPanels
                            Dim customText As DrawDimensionLine = New DrawDimensionLine
                            ' For "AFA" hinging, panels 1 and 3 go to the first and fourth quarter
                            ' centres: x = StartX + W/8 and StartX + 7W/8. Other counters use even
                            ' spacing.
                            If GetHinge = "AFA" And (Counter = 1 Or Counter = 3) Then
                                Dim DrawCounter As Integer = Counter
                                If Counter = 3 Then DrawCounter = 4
                                customText = New DrawDimensionLine(CSng(oWin.StartX + (oWin.Width / 8) + (oWin.Width / 4) * (DrawCounter - 1)), CSng(oWin.StartY + (oWin.Height * 0.7)), CSng(oWin.StartX + (oWin.Width / 8) + (oWin.Width / 4) * (DrawCounter - 1)), CSng(oWin.StartY + (oWin.Height * 0.7)), 0, "?", 60, Color.Black, "Arial", 1, DimensionOrientation.Vertical)
                            Else
                                ' Label at the centre of panel Counter when the width is split
                                ' evenly. For example, width 90 with 3 panels gives x offsets 15,
                                ' 45 and 75.
                                customText = New DrawDimensionLine(CSng(oWin.StartX + (oWin.Width / (TotalPanels * 2))) + (oWin.Width / TotalPanels) * (Counter - 1), CSng(oWin.StartY + (oWin.Height * 0.7)), CSng(oWin.StartX + (oWin.Width / (2 * TotalPanels))) + (oWin.Width / TotalPanels) * (Counter - 1), CSng(oWin.StartY + (oWin.Height * 0.7)), 0, "?", 60, Color.Black, "Arial", 1, DimensionOrientation.Vertical)

                            End If

                            customText.ShowLines = False
                            newLayer.AddPrime(customText)
                        Next
                        oWin.oPC.AddLayer(newLayer)
                    End If

                End If
            End If

            ' And binds tighter than Or, so this is a custom style, or a fiberglass Deluxe unit
            ' whose style ends in "SDL".
            If GetPanelStyle.StartsWith("Custom Panel Style") Or _
                   SashMaterial = "Fiberglass" And GetPanelType = "Deluxe" And GetPanelStyle.EndsWith("SDL") Then
                'Clear grille gars when MUL option is used
                If Not oWin.Grillepattern Is Nothing Then
                    ' Both the pattern's own layers and every bar's layers are emptied, so no
                    ' grille drawing remains for this window.
                    oWin.Grillepattern.oPC.oLayers.Clear()
                    For Each bar As GrilleBar In oWin.Grillepattern.GrilleBars
                        bar.oPC.oLayers.Clear()
                    Next
                End If
            End If
        Next

    End Sub

End Class
