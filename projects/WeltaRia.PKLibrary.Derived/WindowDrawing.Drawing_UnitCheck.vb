' Supplies drawing hooks for a window or door in the configurator. Drawing_UnitCheck reports
' whether the frame size and key shape dimensions are usable. Drawing_AddDimensionParameters
' copies the frame size, shape-specific dimensions and, for standard glass, panel sizes into the
' Parametric object it is given. FindEntryDoorImageName picks a door style image path and confirms
' that the file exists under DataAccess.ConfiguratorImagesPath. IsGlassTempered and
' OldDrawingLogic run custom checks before or after the base class. OldDrawingLogic changes the
' window in place: it sets layer fills and glass shapes, then calls its helpers in a fixed order.
' Option Strict Off lets the string "X" be passed where Split expects a Char.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Controls.RenderControl.Primes
Imports System.Drawing


Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    ''' <summary>
    ''' Starts as True and only ever flips to False, with no early exit, so every dimension is
    ''' scanned. For example, a window with Width 0 returns False even if all its dimensions are
    ''' valid.
    ''' </summary>
    Public Function Drawing_UnitCheck(ByVal window As WeltaRia.AWindow) As Boolean
        'NOTE: This is called by the Coordinator object to see if all the information is provided necessary to draw this window.
        Dim oDim As Dimension
        Drawing_UnitCheck = True
        If window.Width <= 0 Or window.Height <= 0 Then Drawing_UnitCheck = False
        For Each oDim In window.Dimensions
            ' Dimensions that are hidden and not marked Required are skipped. Only the two names
            ' below are validated here.
            If oDim.Visible Or oDim.CommonLogicValue = CommonLogicValues.Required Then
                Select Case oDim.BackendName
                    Case "Frame Short Side", "Frame Head Length"
                        ' Any comparison with NaN is false, so the IsNaN test is what rejects a
                        ' NaN value that the <= 0 test would let through.
                        If oDim.Value <= 0 Or Single.IsNaN(oDim.Value) Then
                            Drawing_UnitCheck = False
                        End If
                End Select
            End If
        Next

    End Function
    ''' <summary>
    ''' Returns an image path that starts with "\\" and is relative to the configurator images
    ''' folder, or an empty string when no lookup finds one. The path is returned in this marked
    ''' form, not as the full disk path that was checked.
    ''' </summary>
    Function FindEntryDoorImageName(ByRef window As Window) As String
        ' find the exterior entry door's image name and return it

        'Swing direction stuff is done in DoorAbstract.

        Dim bImageFound As Boolean
        Dim sHolder As String
        Dim sCurrentSize As String
        Dim sCurrentMaterial As String
        Dim sCurrentStyle As String
        Dim sCurrentPanelStyle As String
        Dim sCurrentGlassSize As String : sCurrentGlassSize = ""
        Dim sCurrentModel As String
        Dim sScreenQuestion As String
        sCurrentMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Sash Material")
        sCurrentPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style")
        sCurrentGlassSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "Glass Size")
        sScreenQuestion = ""
        ' sScreenQuestion becomes "width::height" from the display names of the Call Width and
        ' Call Height answers. For example, 36 and 80 give "36::80". It stays empty unless both
        ' dimensions exist, are visible and are answered.
        If window.Dimensions("Call Width") IsNot Nothing Then
            If window.Dimensions("Call Width").Visible Then
                If window.Dimensions("Call Height") IsNot Nothing Then
                    If window.Dimensions("Call Height").Visible Then
                        If window.Dimensions("Call Width").CurrentAnswer IsNot Nothing Then
                            If window.Dimensions("Call Height").CurrentAnswer IsNot Nothing Then
                                sScreenQuestion = window.Dimensions("Call Width").CurrentAnswer.DisplayName & "::" & window.Dimensions("Call Height").CurrentAnswer.DisplayName
                            End If
                        End If
                    End If
                End If
            End If
        End If
        sCurrentGlassSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Glass", "Glass Size")
        ' An empty Glass Size in the Glass group falls back to the Sidelite Panel group's Sidelite
        ' Glass Size.
        If Len(sCurrentGlassSize) = 0 Then
            sCurrentGlassSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Sidelite Panel", "Sidelite Glass Size")
        End If

        'changes for sizes.
        sHolder = window.LookupAttribute(146, Trim(sScreenQuestion), Trim(sCurrentMaterial) & "::" & Trim(sCurrentPanelStyle), Trim(sCurrentGlassSize) & "::")
        ' The attribute lookup result above is overwritten here for Fiberglass or any material
        ' containing "Steel" (a case-sensitive match), for interior doors and for exterior doors.
        ' It survives only when none of these branches applies.
        If sCurrentMaterial = "Fiberglass" Or sCurrentMaterial.Contains("Steel") Then
            sHolder = "QA\K-Door Styles\Unavailable.jpg"
            ' Each nested check stops at the first missing group, question or answer, so the
            ' Unavailable image stays in place unless Panel Style has an answer. That answer's
            ' HelpImage replaces the Unavailable image even when it is empty.
            If window IsNot Nothing Then
                If window.QuestionGroups("Unit") IsNot Nothing Then
                    If window.QuestionGroups("Unit").Questions("Panel Style") IsNot Nothing Then
                        If window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer IsNot Nothing Then
                            sHolder = window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer.HelpImage
                        End If
                    End If
                End If
            End If
        ElseIf CSSharedFunctions.CC_IsInteriorDoor(window) Then
            ' Interior doors build the path from the model or panel style. Bifold doors add "BF"
            ' before the extension, so a panel style of "6 Panel" on a bifold gives "QA\Interior
            ' Door Styles\6 PanelBF.jpg".
            sCurrentModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Model")
            If sCurrentModel = "Flush" Then
                If CSSharedFunctions.CC_IsInteriorBifoldDoor(window) Then
                    sHolder = "QA\Interior Door Styles\FLUSHBF.jpg"
                Else
                    sHolder = "QA\Interior Door Styles\FLUSH.jpg"
                End If
            Else
                If CSSharedFunctions.CC_IsInteriorBifoldDoor(window) Then
                    sHolder = "QA\Interior Door Styles\" & sCurrentPanelStyle & "BF.jpg"
                Else
                    sHolder = "QA\Interior Door Styles\" & sCurrentPanelStyle & ".jpg"
                End If

            End If
        ElseIf CSSharedFunctions.CC_IsExteriorDoor(window) Then
            ' Exterior doors that are neither fiberglass nor steel always get the Custom image.
            sHolder = "QA\K-Door Styles\Custom.jpg"

        End If

        ' The "\\" prefix marks the path as relative to the images folder. Only that marker is
        ' swapped for the real folder below.
        If Len(sHolder) > 0 Then
            sHolder = "\\" & sHolder
        End If

        If Len(sHolder) > 0 Then
            ' Replace substitutes every "\\" in the path, not just the leading one.
            If sHolder.Contains("\\") Then
                Dim sFilePathConditional As String
                sFilePathConditional = Replace(sHolder, "\\", DataAccess.ConfiguratorImagesPath & "\")
                ' This avoids a doubled separator. An images path of "C:\Img" yields
                ' "C:\Img\QA\...", and "C:\Img\" yields the same result.
                If DataAccess.ConfiguratorImagesPath.EndsWith("\") Then
                    sFilePathConditional = Replace(sHolder, "\\", DataAccess.ConfiguratorImagesPath)
                End If
                ' bImageFound keeps its default False when sHolder is empty, which sends control
                ' into the fallback below.
                bImageFound = System.IO.File.Exists(sFilePathConditional)
            End If
        End If
        ' The fallback lookup keys on "No Image::::" plus the upper-cased glass size. Its result
        ' is not checked on disk, and an empty result is returned as "".
        If Len(sHolder) = 0 OrElse Not bImageFound Then
            sHolder = window.LookupAttribute(146, Trim(sScreenQuestion), Trim(sCurrentMaterial) & "::" & Trim(sCurrentPanelStyle), "No Image::::" & UCase(Trim(sCurrentGlassSize)))

            If Len(sHolder) > 0 Then
                sHolder = "\\" & sHolder
            End If
        End If
        FindEntryDoorImageName = sHolder

    End Function
    ''' <summary>
    ''' Returns the same Parametric object it receives, after adding parameters to it. Frame Width
    ''' and Frame Height are always added. Shape parameters follow by WindowType, and glass panel
    ''' parameters are added only for a visible standard glass family.
    ''' </summary>
    Function Drawing_AddDimensionParameters(ByVal window As WeltaRia.AWindow, ByVal oParametric As WeltaRia.Parametric) As WeltaRia.Parametric
        Drawing_AddDimensionParameters = oParametric

        'NOTE: Do not Add by QuestionType code steps here - use a seperate function in FunctionsPK1.

        Dim oQuestion As WeltaRia.Question
        Call oParametric.AddParameter("Frame Width", window.Width)
        Call oParametric.AddParameter("Frame Height", window.Height)

        'Sets parameters in the Parametric Code for Short/Long side for Trapezoids & Parallelograms
        Select Case window.WindowType

            Case WindowTypes.Rectangle
                'all done in the base code.

            Case WindowTypes.LRightTriangle, WindowTypes.RightTriangle, WindowTypes.LRightTrapezoid, WindowTypes.RRightTrapezoid
                ' Only this case checks visibility. A hidden Frame Short Side is sent as 0 rather
                ' than its stored value.
                If window.Dimensions("Frame Short Side").Visible Then
                    Call oParametric.AddParameter("Frame Short Side", window.Dimensions("Frame Short Side").Value)
                Else
                    Call oParametric.AddParameter("Frame Short Side", 0)
                End If

            Case WindowTypes.LTrapezoid, WindowTypes.RTrapezoid
                ' Both values are read unconditionally. Drawing_UnitCheck already rejects them
                ' when they are visible or required and not positive.
                Call oParametric.AddParameter("Frame Short Side", window.Dimensions("Frame Short Side").Value)
                Call oParametric.AddParameter("Frame Head Length", window.Dimensions("Frame Head Length").Value)

            Case WindowTypes.ObliqueTriangle, WindowTypes.RightParallelogram
                Call oParametric.AddParameter("Frame Pitch Offset", window.Dimensions("Frame Pitch Offset").Value)

            Case WindowTypes.LeftParallelogram
                ' The single Frame Pitch Offset dimension feeds the horizontal parameter, and the
                ' vertical offset is fixed at 0.
                Call oParametric.AddParameter("Frame Horizontal Pitch Offset", window.Dimensions("Frame Pitch Offset").Value)
                Call oParametric.AddParameter("Frame Vertical Pitch Offset", 0)


            Case WindowTypes.Pentagon
                Call oParametric.AddParameter("Frame Short Side", window.Dimensions("Frame Short Side").Value)

            Case WindowTypes.Circle, WindowTypes.Ellipse
                Call oParametric.AddParameter("Frame Radius", window.Dimensions("Frame Radius").Value)
                Call oParametric.AddParameter("Frame Short Side", window.Dimensions("Frame Short Side").Value)
                ' Radius Point Offset is added only when the dimension exists and is positive, and
                ' its parameter name drops the "Frame" prefix.
                If window.Dimensions("Frame Radius Point Offset") IsNot Nothing Then
                    If window.Dimensions("Frame Radius Point Offset").Value > 0 Then
                        Call oParametric.AddParameter("Radius Point Offset", window.Dimensions("Frame Radius Point Offset").Value)
                    End If
                End If

            Case WindowTypes.LPattern, WindowTypes.BoxBay, WindowTypes.ThreeSideHeptagon, WindowTypes.Octagon
                Call oParametric.AddParameter("Frame Radius", window.Dimensions("Frame Radius").Value)

            Case WindowTypes.RightTrapezoid, WindowTypes.RightHexagon
                Call oParametric.AddParameter("Frame Radius", window.Dimensions("Frame Radius").Value)
                Call oParametric.AddParameter("Frame X-Axis", window.Dimensions("Frame X-Axis").Value)
                Call oParametric.AddParameter("Frame Y-Axis", window.Dimensions("Frame Y-Axis").Value)

            Case WindowTypes.Eyebrow, WindowTypes.RightCircularFillerArch
                ' Eyebrow takes its short side from Frame Radius Point Offset.
                ' RightCircularFillerArch uses its own Frame Short Side.
                If window.WindowType = WindowTypes.Eyebrow Then
                    Call oParametric.AddParameter("Frame Short Side", window.Dimensions("Frame Radius Point Offset").Value)
                Else
                    Call oParametric.AddParameter("Frame Short Side", window.Dimensions("Frame Short Side").Value)
                End If
                Call oParametric.AddParameter("Frame Minor Radius", window.Dimensions("Frame Minor Radius").Value)
                Call oParametric.AddParameter("Frame Major Radius", window.Dimensions("Frame Major Radius").Value)
            Case WindowTypes.Trapatio, WindowTypes.Trapazoid
                ' Trapatio and Trapazoid also map Frame Radius Point Offset onto Frame Short Side.
                ' Trapezeoid below uses Frame Short Side itself.
                Call oParametric.AddParameter("Frame Short Side", window.Dimensions("Frame Radius Point Offset").Value)
                Call oParametric.AddParameter("Frame Minor Radius", window.Dimensions("Frame Minor Radius").Value)
                Call oParametric.AddParameter("Frame Major Radius", window.Dimensions("Frame Major Radius").Value)
            Case WindowTypes.Trapezeoid
                Call oParametric.AddParameter("Frame Short Side", window.Dimensions("Frame Short Side").Value)
                Call oParametric.AddParameter("Frame Minor Radius", window.Dimensions("Frame Minor Radius").Value)
                Call oParametric.AddParameter("Frame Major Radius", window.Dimensions("Frame Major Radius").Value)


            Case WindowTypes.LeftCircularFillerArch, WindowTypes.RightCircular_90Degree_Pie_Piece, WindowTypes.LeftCircular_90Degree_Pie_Piece
                Call oParametric.AddParameter("Frame Short Side", window.Dimensions("Frame Short Side").Value)
                Call oParametric.AddParameter("Frame Radius", window.Dimensions("Frame Radius").Value)

            Case WindowTypes.LRightCircularSegment, WindowTypes.RRightCircularSegment
                Call oParametric.AddParameter("Frame Minor Radius", window.Dimensions("Frame Minor Radius").Value)
                Call oParametric.AddParameter("Frame Major Radius", window.Dimensions("Frame Major Radius").Value)

        End Select



        'Glass Shape

        Dim oGroup As WeltaRia.QuestionGroup
        Dim oWidthQuestion As WeltaRia.Question
        ' Door Panel is preferred over Sidelite Panel, and each group is used only if it has
        ' visible questions. If neither group qualifies, no glass parameters are added.
        If window.QuestionGroups("Door Panel") IsNot Nothing AndAlso window.QuestionGroups("Door Panel").HasVisibleQuestions Then
            oGroup = window.QuestionGroups("Door Panel")
            oWidthQuestion = window.QuestionGroups("Door Panel").Questions("Glass Size")
        ElseIf window.QuestionGroups("Sidelite Panel") IsNot Nothing AndAlso window.QuestionGroups("Sidelite Panel").HasVisibleQuestions Then
            oGroup = window.QuestionGroups("Sidelite Panel")
            oWidthQuestion = window.QuestionGroups("Sidelite Panel").Questions("Sidelite Glass Size")
        End If

        If oGroup IsNot Nothing AndAlso oWidthQuestion IsNot Nothing Then
            ' Parameters are added for the first visible question whose backend name contains
            ' "Glass Family" and whose answer contains "Standard", provided the glass size is
            ' answered. Exit For keeps them from being added twice.
            For Each oQuestion In oGroup.Questions

                If oQuestion.BackendName.Contains("Glass Family") AndAlso oQuestion.Visible AndAlso oQuestion.CurrentAnswerBackendName.Contains("Standard") _
                    AndAlso oWidthQuestion.CurrentAnswerBackendName <> "Unanswered" Then

                    Dim arWidthHeight() As String
                    Dim WidthLessStile As Single
                    Dim HeightLessRail As Single
                    ' Is Commodity is passed as the string "True", not as a Boolean.
                    Call oParametric.AddParameter("Is Commodity", "True")

                    ' Product types not listed here add no Glass Num Wide parameter.
                    Select Case window.ProductType
                        Case ProductTypes.PatioDoor, ProductTypes.GlideWindow, ProductTypes.Slider
                            Call oParametric.AddParameter("Glass Num Wide", 2)
                        Case ProductTypes.SingleCustomWindow, ProductTypes.PictureWindow
                            Call oParametric.AddParameter("Glass Num Wide", 1)
                        Case ProductTypes.QuadrupleWindow
                            Call oParametric.AddParameter("Glass Num Wide", 4)
                        Case ProductTypes.TripleWindow
                            Call oParametric.AddParameter("Glass Num Wide", 3)
                    End Select


                    Dim WidthHeightCurrent As String = oWidthQuestion.CurrentAnswerBackendName
                    ' An upper-case X takes priority. A size with no x at all gives a one-element
                    ' array, so width and height are then read from the same text.
                    If WidthHeightCurrent.Contains("X") Then
                        arWidthHeight = WidthHeightCurrent.Split("X")
                    Else
                        arWidthHeight = WidthHeightCurrent.Split("x")
                    End If
                    ' Up to two trailing words are cut from the height part while it is longer
                    ' than 3 characters. For example, "22 X 64 Full Lite" gives "64 Full" and
                    ' then "64".
                    arWidthHeight(arWidthHeight.Length - 1) = arWidthHeight(arWidthHeight.Length - 1).Trim
                    If arWidthHeight(arWidthHeight.Length - 1).Length > 3 AndAlso arWidthHeight(arWidthHeight.Length - 1).Contains(" ") Then arWidthHeight(arWidthHeight.Length - 1) = arWidthHeight(arWidthHeight.Length - 1).Substring(0, arWidthHeight(arWidthHeight.Length - 1).LastIndexOf(" ")).Trim
                    If arWidthHeight(arWidthHeight.Length - 1).Length > 3 AndAlso arWidthHeight(arWidthHeight.Length - 1).Contains(" ") Then arWidthHeight(arWidthHeight.Length - 1) = arWidthHeight(arWidthHeight.Length - 1).Substring(0, arWidthHeight(arWidthHeight.Length - 1).LastIndexOf(" ")).Trim
                    ' 7 is the default for any part that is not numeric. For example, "22 X 64"
                    ' gives 22 and 64, while "22 X Full" keeps a height of 7.
                    WidthLessStile = 7
                    HeightLessRail = 7
                    If IsNumeric(arWidthHeight(0).Trim) Then WidthLessStile = CSng(arWidthHeight(0).Trim)
                    If IsNumeric(arWidthHeight(arWidthHeight.Length - 1).Trim) Then HeightLessRail = CSng(arWidthHeight(arWidthHeight.Length - 1).Trim)

                    Call oParametric.AddParameter("Panel Width", WidthLessStile)
                    Call oParametric.AddParameter("Panel Height", HeightLessRail)
                    Call oParametric.AddParameter("Glass Shape", "Rectangle")
                    ' Stile Width is half the frame width minus half the panel width. A 36-wide
                    ' window with a 22 panel gives 18 - 11 = 7.
                    Call oParametric.AddParameter("Stile Width", window.Width / 2 - WidthLessStile / 2)
                    Call oParametric.AddParameter("Panel Prefit", 0.4375)


                    Exit For
                End If
            Next oQuestion
        End If


    End Function

    ''' <summary>
    ''' Returns True when any Glass sub-unit that holds SourceGlass answers Tempered with text
    ''' containing "yes" in any case, such as "Yes - Full". Otherwise it defers to the base class.
    ''' Custom units skip both checks.
    ''' </summary>
    Public Overrides Function IsGlassTempered(ByVal SourceWindow As WeltaRia.AWindow, ByVal SourceGlass As WeltaRia.Glass) As Boolean
        'NOTE - Tempered Attribute should be set on glass so user can use it in their tag. This is just for drawing code if the tag doesn't cover it.

        'Be Responsible if Custom Door.

        If CSSharedFunctions.CC_IsCustomUnit(SourceWindow) Then
            ' Exit Function leaves the default False, so the base method is never consulted for
            ' custom units.
            Exit Function

        Else
            Dim oParentWindow As AWindow
            For Each window As WeltaRia.AWindow In CommonConstants.FindSubUnits(SourceWindow, "Glass")
                oParentWindow = window

                ' Only sub-units whose glass collection includes SourceGlass are checked, so
                ' Tempered answers on other glass sub-units are ignored.
                If oParentWindow.glass IsNot Nothing AndAlso oParentWindow.glass.Contains(SourceGlass) Then
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Tempered").IndexOf("Yes", System.StringComparison.OrdinalIgnoreCase) >= 0 Then
                        Return True
                    End If
                End If

            Next
            ' Call the base method in case it finds something
            Return MyBase.IsGlassTempered(SourceWindow, SourceGlass)
        End If
    End Function

    'The function below allows you to change the draw/shade order of the layers.
    Public Overrides Sub SetDrawingLayerOrder(ByVal CurrentLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer, ByVal CurrentWindow As WeltaRia.AWindow)
        '-------------------------------
        'To change the layer order for drawing suppy a number starting at 0 and working up with values greater than 0

        'To change the layer order if shading suppply a number less than 0
        'The higher the number the earlier the layer will be shaded.. IE -5 will get shaded before -4
        '-------------------------------
        Call MyBase.SetDrawingLayerOrder(CurrentLayer, CurrentWindow)

    End Sub

#Region "old drawing logic (moved down from GenericWindowVBA.dll)"

    ''' <summary>
    ''' The older drawing logic that needs to be called after building colors, so it eventually needs to be called from OnBuildColor
    ''' </summary>
    ''' <param name="window">The window to be drawn</param>
    ''' <param name="DrawSection">The name of the drawn object to be drawn (as represented when the DrawingType conversion of the this item was done)</param>
    ''' <remarks></remarks>
    Public Overrides Sub OldDrawingLogic(ByVal window As AWindow, ByVal DrawSection As Integer)
        ' This function is used by the ExtendedDrawing (derived from the GenericWindow code module) to determine the
        ' changes to make to the default drawing of the window.
        ' Changes made here can change the object to something more appropriate for the item that it represents,
        ' e.g. an arch (by adding simulated arch radius dimensions).

        Call MyBase.OldDrawingLogic(window, DrawSection)

        ' The glass layer of a stand-alone component parts screen is filled solid.
        If CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(window) Then
            ' Every region in each layer named Glass gets a solid fill. The Try wraps each layer
            ' separately, so an exception in one layer is swallowed and the remaining layers are
            ' still processed.
            For Each oLayer As Primes.LayerContainer In window.oPC.oLayers
                Try
                    Select Case oLayer.sLayerName
                        Case "Glass"
                            For Each oArea As Primes.DrawRegion In oLayer.oPrimes
                                oArea.FillPrime = ZALDETIA.Controls.RenderControl.Primes.PrimeFill.Solid
                            Next
                    End Select
                Catch Exception As System.Exception

                End Try
            Next
        End If

        ' Glass without a shape takes the shape of the window.

        Dim oGlass As Glass

        ' Glass with no shape inherits the window's shape, but only when the window itself has a
        ' shape. Glass that already has a shape keeps it.
        If window.WindowType <> WindowTypes.None Then
            For Each oGlass In window.glass
                If oGlass.GlassShape = WindowTypes.None Then
                    oGlass.GlassShape = window.WindowType
                End If
            Next
        End If

        ' These helpers run after base drawing, the solid fill and the glass shape assignment
        ' above. The first three also receive the window's ParentWrapping.
        HandleDelayedDimensionChange(window, window.ParentWrapping)

        FillSimulatedArcRadiusDimensions(window, window.ParentWrapping)
        DrawSimulatedArchDLO(window, window.ParentWrapping)
        AddEgressLabels(window)
        AddWOCDLabels(window)

    End Sub

#End Region

End Class
