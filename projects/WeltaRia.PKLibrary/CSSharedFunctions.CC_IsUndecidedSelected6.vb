' Answers yes/no rule questions about a window or door unit: whether undecided answers remain,
' whether the height used for the locking-stile check is outside a limit, whether divided-lite
' bars should be flagged on the exterior or interior side, whether a drawing is required, and
' whether a floor sill applies or is allowed. Each function reads answers through
' GetQuestionCurrentBackEndValue, walks sub-units with FindSubUnits or SubUnits.GetByType, and
' gets computed values from CustomValue. The two functions that take strReturn only read it, as a
' selector for which limit or side to test. The interior bar check first calls the same function
' with the exterior selector.
Imports System.Drawing
Imports TormeVex
Imports System.Math
Imports System.Web.Script.Serialization
Partial Public Class CSSharedFunctions : Inherits VSAPKLibrary
    ''' <summary>
    ''' Returns True when the Unit section's production year or production month answer is
    ''' "Undecided". A Nothing window returns False.
    ''' </summary>
    Public Shared Function CC_IsUndecidedSelected6(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            ' Or does not short-circuit, so both lookups run even when the year already matches.
            ' The result is the same as it would be with OrElse.
            If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Year Produced", True) = "Undecided" Or GetQuestionCurrentBackEndValue(oWindow, "Unit", "Month Produced", True) = "Undecided" Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Checks three things in order and returns True at the first match: each glass sub-unit's
    ''' shape, then the item's overall shape, then a glass piece count of "00". A window with no
    ''' glass sub-units skips straight to the item-level checks.
    ''' </summary>
    Public Shared Function CC_IsUndecidedSelected7(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            ' FindSubUnits returns the sub-units of the "Glass" kind. An empty result just skips
            ' this loop.
            For Each coWindow As AWindow In FindSubUnits(oWindow, "Glass")
                If GetQuestionCurrentBackEndValue(coWindow, "Glass", "Glass Shape", True) = "Undecided" Then
                    Return True
                End If
            Next coWindow
            If Not oWindow Is Nothing Then
                If GetQuestionCurrentBackEndValue(oWindow, "Item Information", "Overall Shape", True) = "Undecided" Then
                    Return True
                End If
                ' The piece count is compared as text, so only the exact back-end value "00"
                ' matches. "0" or a blank answer does not.
                If GetQuestionCurrentBackEndValue(oWindow, "Item Information", "Number of Pieces of Glass Required", True) = "00" Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True only when the Door Hardware answer in the Hardware-Accessories section is
    ''' "Undecided".
    ''' </summary>
    Public Shared Function CC_IsUndecidedSelected8(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow Is Nothing Then
                If GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True) = "Undecided" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Finds the minimum and maximum height for the sash side being checked, then tests one limit
    ''' chosen by strReturn: "UnderMPTMinimum" (min &lt; 36), "UnderMPTMinimum5Point" (min &lt;
    ''' 76.78125 and exterior door), "UnderMPTMinimumNoCut" (min &lt; 70) or "OverMPTMaximum" (max
    ''' &gt; 120). An unknown selector, a unit that fails the gates, or a zero min or max returns
    ''' False.
    ''' </summary>
    Public Shared Function CC_CheckLockingStileInfo(ByVal SourceWindow As AWindow, ByRef strReturn As String) As Boolean
        ' All classification flags and answers are read up front, even for units that fail the
        ' first gate.
        Dim blnVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim blnExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim blnAllStat As Boolean = CC_IsAllStat(SourceWindow)
        Dim blnFoldingDoor As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim blnSingleManual As Boolean = CC_IsSingleManual(SourceWindow)
        Dim blnDoubleManual As Boolean = CC_IsDoubleManual(SourceWindow)
        Dim strHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim strOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        ' Only non-vinyl units that are folding or exterior doors are checked.
        If blnVinyl = False And (blnFoldingDoor Or blnExteriorDoor) Then
            ' Exterior doors for which CC_IsAllStat is true are excluded.
            If Not (blnExteriorDoor And blnAllStat) Then
                ' A folding unit must pass CC_IsSingleManual or CC_IsDoubleManual. A folding unit
                ' that passes neither is skipped.
                If Not (blnFoldingDoor And (blnSingleManual = False And blnDoubleManual = False)) Then
                    If SourceWindow.Height > 0 Then
                        ' Zero acts as a "no height found" value. If it is still zero at the limit
                        ' test, the function returns False.
                        Dim decMin As Single = 0
                        Dim decMax As Single = 0
                        ' For this sash material, one computed value from CustomValue is used as
                        ' both the minimum and the maximum, so the sub-units are not read.
                        If strSashMaterial = "Fiberglass" Then
                            decMin = CustomValue("CalculateSashOSMHeight", DirectCast(SourceWindow.ParentCommon, VSACommon), SourceWindow)
                            decMax = decMin
                        ElseIf blnFoldingDoor Or SourceWindow.Shape = WindowTypes.Rectangle Then
                            Dim oSubUnit As AWindow
                            ' oSubunit is the variable declared on the line above, because VB
                            ' names are case-insensitive. Exit For stops after the first sash.
                            For Each oSubunit In SourceWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                                decMin = oSubunit.Height
                                decMax = decMin
                                Exit For
                            Next
                        Else
                            ' Other shapes need the side length of each sash from its ADP
                            ' components. Which side counts depends on the sash position, the
                            ' hinging and the operation.
                            Dim intCount As Integer = 0
                            Dim decCHeight As Single
                            For Each osubUnit As AWindow In SourceWindow.SubUnits.GetByType(SubUnitTypes.Sash)
                                intCount = intCount + 1
                                Dim decLeft As Single = 0
                                Dim decRight As Single = 0
                                Dim adpPrim As AAdvacnedDrawingParametric = osubUnit.ADP
                                If Not adpPrim Is Nothing Then
                                    ' If a sash has several Left or Right components, the last one
                                    ' in the list wins.
                                    For intIndex = 0 To adpPrim.Components.Count - 1
                                        If adpPrim.Components(intIndex).ComponentLocation = ComponentLocations.Left Then
                                            decLeft = adpPrim.Components(intIndex).Length
                                        ElseIf adpPrim.Components(intIndex).ComponentLocation = ComponentLocations.Right Then
                                            decRight = adpPrim.Components(intIndex).Length
                                        End If
                                    Next
                                End If
                                decCHeight = 0
                                ' First sash example: Outswing with hinging "R", or Inswing with
                                ' "L", takes the left length. AL/AR, Outswing with "L", or Inswing
                                ' with "R" takes the right length. Any other combination leaves 0.
                                If intCount = 1 Then
                                    If (strOperation = "Outswing" And (strhinging = "R" Or strHinging = "ASR")) Or _
                                    (strOperation = "Inswing" And (strhinging = "L" Or strHinging = "SAL")) Then
                                        decCHeight = decLeft
                                    ElseIf (strHinging = "AL" Or strHinging = "AR") Or _
                                    (strOperation = "Outswing" And (strhinging = "L" Or strHinging = "ASL")) Or _
                                    (strOperation = "Inswing" And (strhinging = "R" Or strHinging = "SAR")) Then
                                        decCHeight = decRight
                                    End If
                                ElseIf intCount = 2 Then
                                    If (strHinging = "AL" Or strHinging = "AR") Or _
                                    (strOperation = "Outswing" And strHinging = "SAR") Or _
                                    (strOperation = "Inswing" And strHinging = "ASL") Then
                                        decCHeight = decLeft
                                    ElseIf (strOperation = "Outswing" And strHinging = "SAL") Or _
                                    (strOperation = "Inswing" And strHinging = "ASR") Then
                                        decCHeight = decRight
                                    End If
                                End If
                                ' Zeros never lower the minimum. Example: lengths 80 and then 78
                                ' give min 78 and max 80. Lengths 80 and then 0 give min 80 and
                                ' max 80.
                                If decCHeight > 0 And (decMin = 0 Or decCHeight < decMin) Then
                                    decMin = decCHeight
                                End If
                                If decCHeight > decMax Then
                                    decMax = decCHeight
                                End If
                            Next
                        End If
                        ' Both extremes must be positive before any limit is tested.
                        If decMin > 0 And decMax > 0 Then
                            ' Example: with a min of 72, "UnderMPTMinimum" is False (72 ≥ 36) and
                            ' "UnderMPTMinimumNoCut" is False (72 ≥ 70). "UnderMPTMinimum5Point"
                            ' is True for an exterior door, since 72 < 76.78125.
                            Select Case strReturn
                                Case "UnderMPTMinimum"
                                    If decMin < 36 Then
                                        Return True
                                    End If
                                Case "UnderMPTMinimum5Point"
                                    If decMin < 76.78125 And blnExteriorDoor Then
                                        Return True
                                    End If
                                Case "UnderMPTMinimumNoCut"
                                    If decMin < 70 Then
                                        Return True
                                    End If
                                Case "OverMPTMaximum"
                                    If decMax > 120 Then
                                        Return True
                                    End If
                            End Select
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Works on the parent unit window. It requires a grille application of one specific back-end
    ''' type and, in some cases, a real grille division on at least one glass piece. It then works
    ''' out the bar sizes and tests the side chosen by strReturn ("Exterior" or "Interior"). Any
    ''' other selector returns False.
    ''' </summary>
    Public Shared Function CC_CheckIfPVCPDLBars(ByVal SourceWindow As AWindow, ByRef strReturn As String) As Boolean
        Dim oWindow As Window = GetParentWindow(SourceWindow, SubUnitTypes.Unit)
        If oWindow.Grilleapp Is Nothing Then
            Return False
        End If
        ' Only one grille application type qualifies. Every other type returns False here.
        Dim strGrilleAppType As String = GetGrilleAppBackEndValue(oWindow.Grilleapp)
        If strGrilleAppType <> "Performance Divided Lites" Then
            Return False
        End If
        Dim blnProceed As Boolean = True
        ' When GAI is nonzero, the unit qualifies only if at least one glass piece under
        ' SourceWindow has a visible Grille Division Type answer other than "None" or blank.
        If Not oWindow.Grilleapp Is Nothing AndAlso oWindow.Grilleapp.GAI <> 0 Then
            blnProceed = False
            ' The loop does not stop early. Any single qualifying glass piece sets blnProceed, and
            ' later pieces cannot clear it.
            For Each oChildWin As Window In FindSubUnits(SourceWindow, "Glass")
                For Each oGlass As Glass In oChildWin.glass
                    Dim strBackEnd As String = ""
                    Dim oquestion As Question = oGlass.Questions("Grille Division Type")
                    If Not oquestion Is Nothing Then
                        If oquestion.Visible = True Then
                            If Not oquestion.CurrentAnswer Is Nothing Then
                                strBackEnd = oquestion.CurrentAnswer.BackendName()
                            End If
                        End If
                    End If
                    ' A missing or hidden question, or one with no answer, leaves strBackEnd as ""
                    ' and counts as no division.
                    If strBackEnd = "None" Or strBackEnd = "" Then

                    Else
                        blnProceed = True
                    End If
                Next
            Next
        End If
        If blnProceed = False Then
            Return False
        End If
        ' BarThickness is turned into fraction text at 1/64 precision. The text is compared below
        ' with values such as "7/8" and "1 1/8", so a leading space is removed.
        Dim strSize As String = GeneralMath.ConvertDecimalToFraction(oWindow.Grilleapp.BarThickness, 1 / 64)
        If strSize.StartsWith(" ") And strSize.Length > 1 Then
            strSize = strSize.Remove(0, 1)
        End If
        ' The second size defaults to the first. It is replaced only by a visible Second Bar Size
        ' answer whose display name is not "None".
        Dim strSize2 As String = strSize
        If Not oWindow.Grilleapp Is Nothing Then
            If Not oWindow.Grilleapp.Questions("Second Bar Size") Is Nothing Then
                If oWindow.Grilleapp.Questions("Second Bar Size").Visible = True Then
                    If Not oWindow.Grilleapp.Questions("Second Bar Size").CurrentAnswer Is Nothing Then
                        If oWindow.Grilleapp.Questions("Second Bar Size").CurrentAnswer.DisplayName <> "None" Then
                            strSize2 = oWindow.Grilleapp.Questions("Second Bar Size").CurrentAnswer.DisplayName
                        End If
                    End If
                End If
            End If
        End If
        ' This is True only when the Bar Size question is visible and answered "Custom". It is
        ' used later as a fallback that flags the exterior side.
        Dim blnCustomBars As Boolean = False
        If Not oWindow.Grilleapp Is Nothing Then
            If Not oWindow.Grilleapp.Questions("Bar Size") Is Nothing Then
                If oWindow.Grilleapp.Questions("Bar Size").Visible = True Then
                    If Not oWindow.Grilleapp.Questions("Bar Size").CurrentAnswer Is Nothing Then
                        If oWindow.Grilleapp.Questions("Bar Size").CurrentAnswer.DisplayName <> "None" Then
                            blnCustomBars = oWindow.Grilleapp.Questions("Bar Size").CurrentAnswer.DisplayName = "Custom"
                        End If
                    End If
                End If
            End If
        End If
        Dim strBarMaterial As String
        Dim strFinish As String
        Select Case strReturn
            Case "Exterior"
                ' If the grille application's Wood Exterior Bar answer is "Yes", the exterior side
                ' is never flagged.
                Dim strExteriorWoodBar As String = GetQuestionCurrentBackEndValue(oWindow.Grilleapp, "Wood Exterior Bar", True)
                If strExteriorWoodBar = "Yes" Then
                    Return False
                End If
                strBarMaterial = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Bar Material", True)
                ' One specific Model answer makes the bars count as wood, whatever the Exterior
                ' Bar Material answer says.
                Dim blnCraftsmanModel As Boolean = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True) = "Craftsman"
                Dim strCheckBar As String = ""
                If blnCraftsmanModel Then
                    strCheckBar = "Wood"
                Else
                    strCheckBar = strBarMaterial
                End If
                Dim blnProceedCraftsman As Boolean = True
                ' Wood bars continue only when the finish contains "K-Kron" or "Primed". The
                ' finish is the first non-empty answer among divided lite bar finish, sash finish
                ' and frame finish. Bars of any other material continue without a finish check.
                If strCheckBar = "Wood" Then
                    blnProceedCraftsman = False
                    strFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Finish", True)
                    If strFinish = "" Then
                        strFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True)
                        If strFinish = "" Then
                            strFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
                        End If
                    End If
                    If strFinish.Contains("K-Kron") Or strFinish.Contains("Primed") Then
                        blnProceedCraftsman = True
                    End If
                End If
                If blnProceedCraftsman = False Then
                    Return False
                ElseIf blnProceedCraftsman = True Then
                    Dim strPattern As String = ""
                    ' A "Lower Glass" sub-unit is treated as "Standard", which skips the
                    ' bar-length scan. With no grille pattern, the pattern text stays "" and no
                    ' scan runs.
                    If Not oWindow.Grillepattern Is Nothing Then
                        strPattern = oWindow.Grillepattern.DisplayName
                        If SourceWindow.SubUnitName = "Lower Glass" Then
                            strPattern = "Standard"
                        End If
                    End If
                    ' These named patterns flag the exterior side at once, whatever the bar sizes.
                    If strPattern = "Diamond" Then
                        Return True
                    ElseIf strPattern = "Sunburst" Then
                        Return True
                    ElseIf strPattern = "Gothic" Then
                        Return True
                    ElseIf strPattern = "Spider" Then
                        Return True
                    ElseIf strPattern = "Sunburst" Then
                        Return True
                    ElseIf strPattern = "Starburst" Then
                        Return True
                    ElseIf Not oWindow.Grillepattern Is Nothing Then
                        If oWindow.Grillepattern.GrilleBars.Count > 0 Then
                            If strPattern <> "Standard" Then
                                For Each oGrilleBar As GrilleBar In oWindow.Grillepattern.GrilleBars
                                    If oGrilleBar.GrilleBarType = GrilleBarTypes.Sticking Then
                                        If Not oGrilleBar.GrilleBarSegments(0) Is Nothing Then
                                            If oGrilleBar.GrilleBarSegments(0).SegmentType = SegmentTypes.Middle Then
                                                If strSize = "5/8" Or strSize = "7/8" Then
                                                    If oGrilleBar.GrilleBarSegments(0).Length < 6 Then
                                                        Return True
                                                    End If
                                                ElseIf strSize = "1 1/8" Then
                                                    If oGrilleBar.GrilleBarSegments(0).Length < 7 Then
                                                        Return True
                                                    End If
                                                End If
                                                If GeneralMath.ConvertFractionToDecimal(strSize) > 1.125 Then
                                                    Return True
                                                End If
                                                If GeneralMath.ConvertFractionToDecimal(strSize2) > 1.125 Then
                                                    Return True
                                                End If
                                            End If
                                        End If
                                        ' The same three tests repeat for segment indices 1, 2 and
                                        ' 3.
                                        If Not oGrilleBar.GrilleBarSegments(1) Is Nothing Then
                                            If oGrilleBar.GrilleBarSegments(1).SegmentType = SegmentTypes.Middle Then
                                                If strSize = "5/8" Or strSize = "7/8" Then
                                                    If oGrilleBar.GrilleBarSegments(1).Length < 6 Then
                                                        Return True
                                                    End If
                                                ElseIf strSize = "1 1/8" Then
                                                    If oGrilleBar.GrilleBarSegments(1).Length < 7 Then
                                                        Return True
                                                    End If
                                                End If
                                                If GeneralMath.ConvertFractionToDecimal(strSize) > 1.125 Then
                                                    Return True
                                                End If
                                                If GeneralMath.ConvertFractionToDecimal(strSize2) > 1.125 Then
                                                    Return True
                                                End If
                                            End If
                                        End If
                                        If Not oGrilleBar.GrilleBarSegments(2) Is Nothing Then
                                            If oGrilleBar.GrilleBarSegments(2).SegmentType = SegmentTypes.Middle Then
                                                If strSize = "5/8" Or strSize = "7/8" Then
                                                    If oGrilleBar.GrilleBarSegments(2).Length < 6 Then
                                                        Return True
                                                    End If
                                                ElseIf strSize = "1 1/8" Then
                                                    If oGrilleBar.GrilleBarSegments(2).Length < 7 Then
                                                        Return True
                                                    End If
                                                End If
                                                If GeneralMath.ConvertFractionToDecimal(strSize) > 1.125 Then
                                                    Return True
                                                End If
                                                If GeneralMath.ConvertFractionToDecimal(strSize2) > 1.125 Then
                                                    Return True
                                                End If
                                            End If
                                        End If
                                        If Not oGrilleBar.GrilleBarSegments(3) Is Nothing Then
                                            If oGrilleBar.GrilleBarSegments(3).SegmentType = SegmentTypes.Middle Then
                                                If strSize = "5/8" Or strSize = "7/8" Then
                                                    If oGrilleBar.GrilleBarSegments(3).Length < 6 Then
                                                        Return True
                                                    End If
                                                ElseIf strSize = "1 1/8" Then
                                                    If oGrilleBar.GrilleBarSegments(3).Length < 7 Then
                                                        Return True
                                                    End If
                                                End If
                                                If GeneralMath.ConvertFractionToDecimal(strSize) > 1.125 Then
                                                    Return True
                                                End If
                                                If GeneralMath.ConvertFractionToDecimal(strSize2) > 1.125 Then
                                                    Return True
                                                End If
                                            End If
                                        End If
                                    End If
                                Next

                            End If
                        End If
                    End If
                End If
                ' This is reached when no pattern rule fired. A custom bar size still flags the
                ' exterior side.
                If blnCustomBars = True Then
                    Return True
                End If
            Case "Interior"
                Dim strBarMaterialInside As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Bar Material", True)
                ' A "4 1/2" size in either the first or second bar size means the interior side is
                ' never flagged.
                If strSize = "4 1/2" Or strSize2 = "4 1/2" Then
                    Return False
                End If
                ' The interior side can be flagged only when the exterior check on the same window
                ' is also True. This recursive call repeats all the grille checks above.
                Dim blnExterior As Boolean = CC_CheckIfPVCPDLBars(SourceWindow, "Exterior")
                If blnExterior Then
                    ' The interior finish is the first non-empty answer among the divided lite bar
                    ' finish, the sash finish and the general interior finish.
                    Dim strFinish2 As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Divided Lite Bar Finish", True)
                    If strFinish2 = "" Then
                        strFinish2 = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Finish", True)
                        If strFinish2 = "" Then
                            strFinish2 = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True)
                        End If
                    End If
                    ' "K-Kron" and "Primed" match anywhere in the finish text. "Colored Prefinish"
                    ' must match exactly.
                    If strFinish2.Contains("K-Kron") Or strFinish2 = "Colored Prefinish" Or strFinish2.Contains("Primed") Then
                        Return True
                    End If
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Passes the result of DrawingRequired through for a non-Nothing window. Otherwise it returns
    ''' False.
    ''' </summary>
    Public Shared Function CC_IsDrawingRequired(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            If Not oWindow Is Nothing Then
                Return DrawingRequired(oWindow)
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' A floor sill counts as present when the computed floor sill offset is positive. Zero or a
    ''' negative offset returns False.
    ''' </summary>
    Public Shared Function CC_IsWindowWithFloorSill(ByVal oWindow As Window) As Boolean
        If oWindow Is Nothing = False Then
            Dim decOffset As Single = CustomValue("ReturnFloorSillOffset", DirectCast(oWindow.ParentCommon, VSACommon), oWindow)
            If decOffset > 0 Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True only for a non-door unit that starts at the floor and has no real bottom mull.
    ''' Its shape must be in the listed set, and it must pass the product checks below. Every other
    ''' case returns False.
    ''' </summary>
    Public Shared Function CC_IsFloorSillAllowedOnWindow(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim blnDoor As Boolean = CC_IsDoor(oWindow)
            ' This is the floor's Y coordinate from CustomValue. The unit's StartY is compared
            ' with it to decide whether the unit sits on the floor.
            Dim singElevation As Single = CustomValue("ReturnFloorYCoordinate", DirectCast(oWindow.ParentCommon, VSACommon), oWindow)
            Dim blnCCPapproved As Boolean = False
            ' Any bottom mull whose type is not None counts as a real mull and blocks the floor
            ' sill. Mulls of type None are ignored.
            If oWindow.BottomMulls.Count > 0 Then
                For Each oMull As Mull In oWindow.BottomMulls
                    If Not oMull.MullType = MullTypes.None Then
                        blnCCPapproved = True
                    End If
                Next
            End If
            ' SinglesAreEqual is used to compare the two Single coordinates instead of a plain
            ' equality test.
            If blnDoor = False And SinglesAreEqual(oWindow.StartY, singElevation) = True And blnCCPapproved = False Then
                Select Case oWindow.Shape
                    ' Shapes not in this list fall out of the Select and return False.
                    Case WindowTypes.Rectangle, WindowTypes.DSL, WindowTypes.SDL, WindowTypes.AtticFigure6, WindowTypes.AtticFigure7, WindowTypes.GothicRectangle, WindowTypes.NonArchedGothic, WindowTypes.QuarterCircleRectangle, WindowTypes.OctagonRectangle, WindowTypes.PentagonRectangle, WindowTypes.EllipseRectangle, WindowTypes.IrregularTrapezoid
                        Dim blnVistaLuxe As Boolean = CC_IsVistaLuxe(oWindow)
                        Dim blnCP As Boolean = CC_IsComplementaryProducts(oWindow)
                        Dim blnCasement As Boolean = CC_IsCasement(oWindow)
                        Dim blnAwning As Boolean = CC_IsAwning(oWindow)
                        Dim blnDirectSet As Boolean = CC_IsVistaLuxeDirectSet(oWindow)
                        ' The first product check must be true and the second false, and at least
                        ' one of the casement, awning or direct-set checks must be true. A triple
                        ' side-by-side configuration is excluded even when all of these pass.
                        If blnVistaLuxe = True And blnCP = False _
                        And (blnCasement = True Or blnAwning = True Or blnDirectSet = True) _
                        And Not oWindow.ProductConfiguration = ProductConfigurations.TripleSideBySide Then
                            Return True
                        End If
                End Select
            End If
        End If
        Return False
    End Function
End Class
