' Places text labels on a common's window drawing. One pass over all windows decides a group label
' for approval status, undecided options and viewing side. Two further methods mark custom-shape
' glass sub-units and other-shape windows one by one. Every label is a DrawDimensionLine with
' ShowLines set False, wrapped in a new LayerContainer and added to a container's oPC. The group
' labels go on SourceCommon.oPC, while shape labels go on the oPC of the sub-unit or window they
' describe. The three methods share no fields and read only their SourceCommon argument and the
' CC_ and GetQuestionCurrentBackEndValue helpers.
Imports System.Math
Imports WeltaRia
Imports ZALDETIA.Controls.RenderControl.Primes
Imports ZALDETIA.DataAccessInterface
Imports System.Drawing
Imports ZALDETIA.Services
Imports ZALDETIA.ControlClasses
Imports TormeVex

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing
    ''' <summary>
    ''' Gathers flags from every window, then draws at most one approval label, an optional
    ''' undecided label and, in the first placement only, a viewing-side label. With no windows
    ''' every flag stays False and every bound stays -999, so OverallWidth and OverallHeight are 0
    ''' and only the exterior-view label is drawn, at x 0 from y 4 to 5.
    ''' </summary>
    Private Sub DrawApprovalDesignation(ByVal SourceCommon As VSACommon)
        ' NeedsApprove, NotApprove and RushApproval are only ever set True, so after the loop each
        ' says whether any window triggered it.
        Dim MilenixOptionApprove As Boolean = False
        Dim NeedsMilenixOptionApproval As Boolean = False
        Dim NotApprove As Boolean = False
        Dim NeedsApprove As Boolean = False
        Dim RushApproval As Boolean = False
        Dim ContainsCustomUnit As Boolean = False
        Dim ContainsByPartNumber As Boolean = False
        Dim ContainsUndecidedItem As Boolean = False
        Dim ContainsOtherShape As Boolean = False
        Dim ContainsOtherMilenixItem As Boolean = False
        Dim ContainsOtherMilenixPart As Boolean = False
        Dim ContainsSpecialOrderItem As Boolean = False
        Dim ContainsComponentPartsOtherComponent As Boolean = False
        Dim ContainsLiftandSlide As Boolean = False
        Dim ContainsStandAloneComponentParts As Boolean = False
        Dim ContainsStandAloneComponentPartsGlass As Boolean = False
        Dim ContainsStandAloneComponentPartsAluminumExtrusion As Boolean = False
        Dim ContainsStandAloneComponentPartsVinylExtrusion As Boolean = False
        Dim ContainsStandAloneComponentPartsScreen As Boolean = False
        Dim ContainsStandAloneComponentPartsPanelInsert As Boolean = False

        ' -999 marks a bound not yet set; the first window replaces it, and later windows push X1
        ' and Y1 down to the smallest start and X2 and Y2 up to the largest end.
        Dim X1 As Single = -999
        Dim Y1 As Single = -999
        Dim X2 As Single = -999
        Dim Y2 As Single = -999
        Dim SHIFTX As Single = -999
        Dim SHIFTY As Single = -999
        ' LSHIFTX1 and LSHIFTX2 stay 0 throughout; LSHIFTY and LSHIFTY2 become 4 and 5 only where
        ' a window sets NeedsMilenixOptionApproval, otherwise the second placement draws its
        ' approval label from SHIFTY to SHIFTY.
        Dim LSHIFTX1 As Single = 0
        Dim LSHIFTX2 As Single = 0
        Dim LSHIFTY As Single = 0
        Dim LSHIFTY2 As Single = 0
        ' Largest brickmould top offset seen; starting at 0 means a negative offset never lowers
        ' it, and it only moves labels in the first placement.
        Dim TopForkOffset As Single = 0

        Dim bUnderDecidedSelected1 As Boolean
        Dim bUnderDecidedSelected2 As Boolean
        Dim bUnderDecidedSelected3 As Boolean
        Dim bUnderDecidedSelected4 As Boolean
        Dim bUnderDecidedSelected5 As Boolean
        Dim bUnderDecidedSelected6 As Boolean
        Dim bUnderDecidedSelected7 As Boolean

        Dim ApprovalStatus1 As String
        Dim ApprovalStatus2 As String
        Dim ApprovalStatus3 As String
        Dim ApprovalStatus4 As String
        Dim ApprovalStatus5 As String
        Dim ApprovalStatus6 As String
        Dim ApprovalStatus7 As String

        Dim ComponentPartType As String

        Dim Window As AWindow

        ' A single pass updates the bounds, the shift values and every flag for each window in
        ' turn.
        For Each Window In SourceCommon.Windows
            ' Example: windows at StartX 0 width 36 and StartX 36 width 24 leave X1 at 0 and X2 at
            ' 60.
            If X1 = -999 Or X1 > Window.StartX Then
                X1 = Window.StartX
            End If
            If Y1 = -999 Or Y1 > Window.StartY Then
                Y1 = Window.StartY
            End If
            If X2 = -999 Or X2 < Window.StartX + Window.Width Then
                X2 = Window.StartX + Window.Width
            End If
            If Y2 = -999 Or Y2 < Window.StartY + Window.Height Then
                Y2 = Window.StartY + Window.Height
            End If



            ' Six answers come from the window's own questions and the seventh from its parent
            ' wrapping cast to VSAWrapping; all are compared below as exact strings.
            ApprovalStatus1 = GetQuestionCurrentBackEndValue(Window, "Unit", "Milenix Custom Option Approval", False, "")
            ApprovalStatus2 = GetQuestionCurrentBackEndValue(Window, "Unit", "Milenix Size Approval", False, "")
            ApprovalStatus3 = GetQuestionCurrentBackEndValue(Window, "Unit", "Other Component Approval", True, "")
            ApprovalStatus4 = GetQuestionCurrentBackEndValue(Window, "Component Parts", "Custom WoodPart Profile Approval", True, "")
            ApprovalStatus5 = GetQuestionCurrentBackEndValue(Window, "Extrusion Component Parts", "Component Profile Part Approval", True, "")
            ApprovalStatus6 = GetQuestionCurrentBackEndValue(Window, "Vinyl Extrusion Component Parts", "Component Profile Part Approval", True, "")
            ApprovalStatus7 = GetQuestionCurrentBackEndValue(CType(Window.ParentWrapping, VSAWrapping), "Miscellaneous", "Request Rush Approval", False, "")

            ' Reset for each window, so after the loop SHIFTX and SHIFTY describe the last window
            ' only: its first layer's limits where positive, else 70 and 50.
            SHIFTX = 70
            SHIFTY = 50
            If Not Window.oPC Is Nothing Then
                If Window.oPC.oLayers.Count > 0 Then
                    If Not Window.oPC.oLayers(0) Is Nothing Then
                        If Not Window.oPC.oLayers(0).limits Is Nothing Then
                            If Window.oPC.oLayers(0).limits.width > 0 Then
                                SHIFTX = CType(Window.oPC.oLayers(0).limits.width, Single)
                            End If
                            If Window.oPC.oLayers(0).limits.height > 0 Then
                                SHIFTY = CType(Window.oPC.oLayers(0).limits.height, Single)
                            End If
                        End If
                    End If
                End If
            End If

            ' Within one window the first match wins: Needs Approval on either Milenix question
            ' beats any No or Not Approved, which beats any approval. Across windows the drawing
            ' order decides instead, so one window pending and another with Other Component
            ' Approval No ends as NOT APPROVED.
            If ApprovalStatus1 = "Needs Approval" Or ApprovalStatus2 = "Needs Approval" Then
                NeedsApprove = True
            ElseIf ApprovalStatus1 = "Not Approved" Or ApprovalStatus2 = "Not Approved" Or ApprovalStatus3 = "No" _
                Or ApprovalStatus4 = "No" Or ApprovalStatus5 = "No" Or ApprovalStatus6 = "No" Then
                NotApprove = True
            ElseIf ApprovalStatus1 = "Approved" Or ApprovalStatus1 = "Quote Approved" Or ApprovalStatus2 = "Approved" Or ApprovalStatus3 = "Yes" Or ApprovalStatus4 = "Yes" Or ApprovalStatus5 = "Yes" Or ApprovalStatus6 = "Yes" Then
                MilenixOptionApprove = True
                ' Rush is read from the parent wrapping, not the unit. An approved window in a
                ' rush wrapping sets MilenixOptionApprove back to False, including a True left by
                ' an earlier window, and sets RushApproval instead.
                If ApprovalStatus7 = "Yes" Then
                    MilenixOptionApprove = False
                    RushApproval = True
                End If
            End If

            ' The seven checks are combined with Or below, so any one of them True for any window
            ' marks the whole group as undecided.
            bUnderDecidedSelected1 = CC_IsUndecidedSelected(Window)
            bUnderDecidedSelected2 = CC_IsUndecidedSelected2(Window)
            bUnderDecidedSelected3 = CC_IsUndecidedSelected3(Window)
            bUnderDecidedSelected4 = CC_IsUndecidedSelected4(Window)
            bUnderDecidedSelected5 = CC_IsUndecidedSelected5(Window)
            bUnderDecidedSelected6 = CC_IsUndecidedSelected6(Window)
            bUnderDecidedSelected7 = CC_IsUndecidedSelected7(Window)

            If bUnderDecidedSelected1 Or bUnderDecidedSelected2 Or bUnderDecidedSelected3 Or bUnderDecidedSelected4 Or bUnderDecidedSelected5 Or bUnderDecidedSelected6 Or bUnderDecidedSelected7 Then
                ContainsUndecidedItem = True
            End If

            ' Most of these flags are assigned rather than accumulated, so after the loop they hold only
            ' the last window's result. ContainsUndecidedItem, NeedsMilenixOptionApproval and the
            ' other-item, other-part, special-order and lift and slide flags differ: once True
            ' they stay True for the rest of the loop.
            ContainsCustomUnit = CC_IsCustomUnit(Window)
            ContainsOtherShape = CC_IsOtherShape(Window)
            ContainsOtherMilenixItem = ContainsOtherMilenixItem Or CC_IsOtherMilenixItem(Window)
            ContainsOtherMilenixPart = ContainsOtherMilenixPart Or CC_IsOtherMilenixPart(Window)
            ContainsSpecialOrderItem = ContainsSpecialOrderItem Or CC_IsSpecialOrderItem(Window)
            ContainsComponentPartsOtherComponent = CC_IsComponentPartsOtherComponent(Window)
            ContainsLiftandSlide = ContainsLiftandSlide Or CC_IsLiftandSlide(Window)
            ContainsStandAloneComponentParts = CC_IsStandAloneComponentParts(Window)
            ContainsStandAloneComponentPartsGlass = CC_IsStandAloneComponentPartsGlass(Window)
            ContainsStandAloneComponentPartsAluminumExtrusion = CC_IsStandAloneComponentPartsAluminumExtrusion(Window)
            ContainsStandAloneComponentPartsVinylExtrusion = CC_IsStandAloneComponentPartsVinylExtrusion(Window)
            ContainsStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(Window)
            ContainsStandAloneComponentPartsPanelInsert = CC_IsStandAloneComponentPartsPanelInsert(Window)
            ContainsByPartNumber = CC_IsByPartNumber(Window)
            ' Read only for the Component Part Kit test in the next condition.
            ComponentPartType = GetQuestionCurrentBackEndValue(Window, "Unit", "Unit Type", True, "")

            ' The first three branches have the same effect and are tried in order; only when all
            ' fail is the brickmould offset examined. The stand-alone test excludes only glass,
            ' aluminum extrusion, screen and panel insert parts, so a stand-alone vinyl extrusion
            ' part still qualifies here, while aluminum extrusion reaches the third branch
            ' instead.
            If ContainsCustomUnit Or ContainsOtherShape Or (ContainsComponentPartsOtherComponent And ComponentPartType = "Component Part Kit") Or (ContainsStandAloneComponentParts And Not (ContainsStandAloneComponentPartsGlass Or ContainsStandAloneComponentPartsAluminumExtrusion Or ContainsStandAloneComponentPartsScreen Or ContainsStandAloneComponentPartsPanelInsert)) Then
                LSHIFTY = 4
                LSHIFTY2 = 5
                NeedsMilenixOptionApproval = True
            ElseIf ContainsByPartNumber Then
                LSHIFTY = 4
                LSHIFTY2 = 5
                NeedsMilenixOptionApproval = True
            ElseIf ContainsStandAloneComponentPartsAluminumExtrusion Then
                LSHIFTY = 4
                LSHIFTY2 = 5
                NeedsMilenixOptionApproval = True
            ElseIf (Window.ParentWindowset.Dimensions.Item("TipToTip Measurement Type") IsNot Nothing) Then
                If Window.ParentWindowset.Dimensions.Item("TipToTip Measurement Type").Answers.Item("Brickmould") IsNot Nothing Then
                    Dim BrickAnswer As String = Window.ParentWindowset.Dimensions.Item("TipToTip Measurement Type").Answers.Item("Brickmould").DisplayName
                    ' Matches Unit Dimension exactly, or any display name containing Brickmould.
                    If BrickAnswer = "Unit Dimension" Or BrickAnswer.Contains("Brickmould") Then
                        ' The offsets are resolved through the library by class and function name,
                        ' passing the windowset, the Brickmould tip-to-tip type and the window;
                        ' the result is used as OffsetSettings.
                        Dim Offset As OffsetSettings = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", _
                                                                                Window.ParentWindowset, TipToTipTypes.Brickmould, Window)
                        ' Keeps the maximum across windows: top offsets of 1.5 then 3 leave
                        ' TopForkOffset at 3.
                        If Offset.TopOffset > TopForkOffset Then
                            TopForkOffset = CType(Offset.TopOffset, Single)
                        End If
                    End If
                End If
            End If

        Next

        ' Example: bounds 0 to 60 across and 0 to 60 high give 60 and 60. Labels use OverallWidth
        ' / 2 as x, which is the group's centre only when X1 is 0.
        Dim OverallWidth As Single = X2 - X1
        Dim OverallHeight As Single = Y2 - Y1
        ' Two placements are used. When no special-order or Milenix-option condition is set,
        ' labels sit above the combined window bounds. Otherwise they are centred on the first
        ' layer's limits (SHIFTX, SHIFTY) of the last window read.
        If Not (NeedsMilenixOptionApproval Or ContainsOtherMilenixItem Or ContainsOtherMilenixPart Or ContainsSpecialOrderItem) Then

            ' Only one approval label is drawn, in the order NotApprove, NeedsApprove,
            ' MilenixOptionApprove; RushApproval gets no label in this placement.
            If NotApprove Then
                Dim oDDL As LayerContainer = New LayerContainer("Milenix Approval")
                ' With OverallHeight 60 and TopForkOffset 3 this label runs from y 72 down to 66
                ' at x OverallWidth / 2.
                Dim L1 As New DrawDimensionLine(OverallWidth / 2, OverallHeight + 9 + TopForkOffset, OverallWidth / 2, OverallHeight + 3 + TopForkOffset, 0, _
                                                        "NOT APPROVED", 16, System.Drawing.Color.Red, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)
            ElseIf NeedsApprove Then
                Dim oDDL As LayerContainer = New LayerContainer("Milenix Approval")
                Dim L1 As New DrawDimensionLine(OverallWidth / 2, OverallHeight + 9 + TopForkOffset, OverallWidth / 2, OverallHeight + 3 + TopForkOffset, 0, _
                                                        "PENDING APPROVAL", 16, System.Drawing.Color.Blue, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)
            ElseIf MilenixOptionApprove Then
                Dim oDDL As LayerContainer = New LayerContainer("Milenix Approval")
                Dim L1 As New DrawDimensionLine(OverallWidth / 2, OverallHeight + 9 + TopForkOffset, OverallWidth / 2, OverallHeight + 3 + TopForkOffset, 0, _
                                                        "SPECIAL UNIT - MAY EXTEND LEADTIME", 12, System.Drawing.Color.Green, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)
            End If
            ' Undecided uses a wider span (+14 to +1) than the approval label and shares the
            ' "Milenix Approval" layer name, so both labels can appear on one drawing.
            If ContainsUndecidedItem Then
                Dim oDDL As LayerContainer = New LayerContainer("Milenix Approval")
                Dim L1 As New DrawDimensionLine(OverallWidth / 2, OverallHeight + 14 + TopForkOffset, OverallWidth / 2, OverallHeight + 1 + TopForkOffset, 0, _
                                                        "UNDECIDED OPTION", 16, System.Drawing.Color.Blue, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)
            End If
            ' One viewing-side label is always drawn here: exterior in green, unless any window
            ' was lift and slide, which gives interior in fuchsia. With OverallHeight 60 and no
            ' offset it spans y 64 to 65.
            If Not ContainsLiftandSlide Then
                Dim oDDL As LayerContainer = New LayerContainer("Image View")
                Dim L1 As New DrawDimensionLine(OverallWidth / 2, OverallHeight + 4 + TopForkOffset, OverallWidth / 2, OverallHeight + 5 + TopForkOffset, 0, _
                                                        "AS VIEWED FROM EXTERIOR", 12, System.Drawing.Color.Green, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)
            Else
                Dim oDDL As LayerContainer = New LayerContainer("Image View")
                Dim L1 As New DrawDimensionLine(OverallWidth / 2, OverallHeight + 4 + TopForkOffset, OverallWidth / 2, OverallHeight + 5 + TopForkOffset, 0, _
                                                        "AS VIEWED FROM INTERIOR", 12, System.Drawing.Color.Fuchsia, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)
            End If
        Else
            ' Same precedence as the first placement with RushApproval added last; positions come
            ' from the last window's SHIFTX and SHIFTY rather than the group bounds, and
            ' TopForkOffset is not used.
            If NotApprove Then
                Dim oDDL As LayerContainer = New LayerContainer("Milenix Approval")
                ' Example: first-layer limits 80 by 60 with LSHIFTY 4 and LSHIFTY2 5 put the text
                ' at x 40, from y 64 to 65.
                Dim L1 As New DrawDimensionLine(SHIFTX / 2, SHIFTY + LSHIFTY, SHIFTX / 2, _
                                                        SHIFTY + LSHIFTY2, 0, _
                                                        "NOT APPROVED", 16, System.Drawing.Color.Red, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)
            ElseIf NeedsApprove Then
                Dim oDDL As LayerContainer = New LayerContainer("Milenix Approval")
                Dim L1 As New DrawDimensionLine(SHIFTX / 2 + LSHIFTX1, SHIFTY + LSHIFTY, SHIFTX / 2 + LSHIFTX2, _
                                                        SHIFTY + LSHIFTY2, 0, _
                                                        "PENDING APPROVAL", 16, System.Drawing.Color.Blue, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)
            ElseIf MilenixOptionApprove Then
                Dim oDDL As LayerContainer = New LayerContainer("Milenix Approval")
                Dim L1 As New DrawDimensionLine(SHIFTX / 2 + LSHIFTX1, SHIFTY + LSHIFTY, SHIFTX / 2 + LSHIFTX2, _
                                                        SHIFTY + LSHIFTY2, 0, _
                                                        "APPROVED - MAY HAVE EXTENDED LEADTIME", 16, System.Drawing.Color.Green, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)
            ElseIf RushApproval Then
                Dim oDDL As LayerContainer = New LayerContainer("Milenix Approval")
                Dim L1 As New DrawDimensionLine(SHIFTX / 2 + LSHIFTX1, SHIFTY + LSHIFTY, SHIFTX / 2 + LSHIFTX2, _
                                                        SHIFTY + LSHIFTY2, 0, _
                                                        "APPROVED RUSH", 16, System.Drawing.Color.Green, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)

            End If
            If ContainsUndecidedItem Then
                Dim oDDL As LayerContainer = New LayerContainer("Milenix Approval")
                ' Uses fixed offsets of +9 and +3, independent of LSHIFTY, so with SHIFTY 60 it
                ' spans y 69 to 63.
                Dim L1 As New DrawDimensionLine(SHIFTX / 2, SHIFTY + 9, SHIFTX / 2, _
                                                        SHIFTY + 3, 0, _
                                                        "UNDECIDED OPTION", 16, System.Drawing.Color.Blue, "Arial", 0, DimensionOrientation.Perpendicular)
                L1.ShowLines = False
                oDDL.AddPrime(L1)
                SourceCommon.oPC.AddLayer(oDDL)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Labels each glass sub-unit of windows that are both stand-alone glass and GS custom shape,
    ''' adding one layer on that sub-unit's own oPC. Returns at once when SourceCommon is Nothing.
    ''' </summary>
    Private Sub DrawCustomShapeDesignation(ByVal SourceCommon As VSACommon)
        If SourceCommon Is Nothing Then
            Exit Sub
        End If
        ' The loop runs only when the first window entry is set.
        If Not SourceCommon.Windows(0) Is Nothing Then
            Dim GlassCount As Integer = 0
            For Each w As AWindow In SourceCommon.Windows
                ' And is not short-circuited in Visual Basic, so both checks run for every window.
                If CC_IsStandAloneComponentPartsGlass(w) And CC_IsGSCustomShape(w) Then
                    For Each p As AWindow In CommonConstants.FindSubUnits(w, "Glass")
                        GlassCount += 1
                        ' Sub-units without any glass entry get no label.
                        If p.glass.Count > 0 Then
                            Dim oDDL As LayerContainer = New LayerContainer("Custom Shape Label")
                            ' Both ends are the same point: the horizontal centre, and two thirds
                            ' of the height below StartY, so StartY 10 with Height 30 gives y 30.
                            ' The text breaks over two lines.
                            Dim L1 As New DrawDimensionLine(p.StartX + p.Width / 2, CSng(p.StartY + p.Height / 1.5), p.StartX + p.Width / 2, CSng(p.StartY + p.Height / 1.5), 0, _
                                                                    "CUSTOM" & vbCrLf & "  SHAPE", 18, System.Drawing.Color.CornflowerBlue, "Arial", 0, DimensionOrientation.Perpendicular)
                            L1.ShowLines = False
                            oDDL.AddPrime(L1)
                            ' Added to p's own container rather than SourceCommon.oPC, so each
                            ' glass sub-unit carries its own label.
                            p.oPC.AddLayer(oDDL)
                        End If
                    Next
                End If

            Next
        End If
    End Sub
    ''' <summary>
    ''' Marks each window where CC_IsOtherShape holds with an OTHER label on that window's own oPC.
    ''' Returns at once when SourceCommon is Nothing, and loops only when the first window entry is
    ''' set.
    ''' </summary>
    Private Sub DrawOtherDesignation(ByVal SourceCommon As VSACommon)
        If SourceCommon Is Nothing Then
            Exit Sub
        End If
        If Not SourceCommon.Windows(0) Is Nothing Then
            Dim GlassCount As Integer = 0
            For Each w As AWindow In SourceCommon.Windows

                If CC_IsOtherShape(w) Then
                    Dim oDDL As LayerContainer = New LayerContainer("Other Shape Label")
                    ' Same centre-and-two-thirds point as the custom shape label: StartX 0, Width
                    ' 36, StartY 0 and Height 48 give x 18, y 32.
                    Dim L1 As New DrawDimensionLine(w.StartX + w.Width / 2, CSng(w.StartY + w.Height / 1.5), w.StartX + w.Width / 2, CSng(w.StartY + w.Height / 1.5), 0, _
                                                            "OTHER", 16, System.Drawing.Color.CornflowerBlue, "Arial", 0, DimensionOrientation.Perpendicular)
                    L1.ShowLines = False
                    oDDL.AddPrime(L1)
                    w.oPC.AddLayer(oDDL)
                End If
            Next
        End If
    End Sub
End Class
