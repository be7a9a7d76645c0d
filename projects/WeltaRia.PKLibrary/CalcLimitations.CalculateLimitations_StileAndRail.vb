' Checks custom stile, rail, panel and glass sizes across every window in common and registers a
' limitation message for each rule that fails. CalculateLimitations_StileAndRail makes a series of
' passes over common.Windows, in this order: piece widths per panel, glass-level custom sizes on
' sliding, DH and transom units, the same for non-overlap multi-slides, matching sizes on
' CC_IsVistaLuxe units, intermediate rail placement, mantel clearance, panel and glass size
' limits, arch/circle head rail fit, and a note for overlap multi-slides. Each pass sets Boolean
' flags over all windows first and then adds at most one message per flag, so several failing
' windows give one message. The flags are reset and reused between passes with meanings that
' differ from their names, so each pass's message block defines what a flag means there.
Imports ZALDETIA.Language
Imports ZALDETIA.WindowDataInterface
Imports WeltaRia
Imports ZALDETIA.UserEvents
Imports ZALDETIA.User.Permissions
Imports TormeVex
Imports ZALDETIA.SharedLibrary

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations



#Region "Windows Limitations"

    ''' <summary>
    ''' common supplies the windows to check. strOverrideSize is only handed on ByRef to each
    ''' AddWindowLimitation_Sizing_Overrideable call, so whatever those calls do to it reaches the
    ''' caller. Messages are added in the order of the blocks below, not in window order.
    ''' </summary>
    Private Sub CalculateLimitations_StileAndRail(ByVal common As VSACommon, _
                                                           ByRef strOverrideSize As String)

        ' Holds the result of IsUserAuthorized_InternalOptions for the current user. It is read
        ' only in the sill rail test, where it narrows which folding units are exempt from the
        ' 4.53 minimum.
        Dim bIsNonEditor As Boolean = CSSharedFunctions.IsUserAuthorized_InternalOptions(Me.UserObject)

        ' Scratch text for each message before it is handed to the limitation call. It carries no
        ' state from one block to the next.
        Dim strOverrideSizeLocal As String = ""

        ' Used only by the arch/circle pass near the end, where it keeps the hard limitation from
        ' being added more than once.
        Dim bFirstTime As Boolean = False
        ' The flags from here to bIsRailLess belong to the first pass. Several of them are later
        ' cleared and reused for different rules, as described at each reset.
        Dim bIsRailTooWide As Boolean = False
        Dim bIsStileTooWide As Boolean = False
        Dim bIsIntermediateRailTooWide As Boolean = False
        Dim bIsIntermediateStileTooWide As Boolean = False

        Dim bIsVentTooShort As Boolean = False
        Dim bIsStileTooShort As Boolean = False
        Dim bIsIntermediateVentTooShort As Boolean = False
        Dim bIsIntermediateStileVentTooShort As Boolean = False

        Dim bIsStationaryTooShort As Boolean = False
        Dim bIsStileStationaryTooShort As Boolean = False
        Dim bIsIntermediateStationaryTooShort As Boolean = False
        Dim bIsIntermediateStileStationaryTooShort As Boolean = False

        Dim bIsPivotTooShort As Boolean = False
        Dim bIsStileTooTall96 As Boolean = False
        Dim bIsStileTooTall120 As Boolean = False
        Dim bIsInteriorPanelOpsTooShort As Boolean = False
        Dim bIsInteriorPanelOpsTooTall As Boolean = False
        Dim bIsCustomPanelStileOps As Boolean = False
        Dim bIsCustomPanelStileTooBig As Boolean = False
        Dim bIsSlidingStileTooShort As Boolean = False
        Dim bIsExteriorFrench As Boolean = False
        Dim bIsPivotStileTooShort As Boolean = False
        Dim bIsRailLess As Boolean = False

        Dim intCount As Integer
        Dim tmpDimension As WeltaRia.Dimension
        Dim dblHeight As Single
        Dim stickingWidth As Single
        Dim strOperation As String
        Dim panelThickness As String
        Dim strPerformance As String
        Dim strSidelitesOperation As String
        Dim bIsStileRailLess As Boolean
        Dim haveStilesAndRailsText As String
        Dim strLeftRightCenter As String

        Dim bIsComplementaryProducts As Boolean
        Dim bIsFolder As Boolean
        Dim bIsFolding As Boolean
        Dim bIsMultiSlide As Boolean
        Dim bIsPivot As Boolean
        Dim bIsSliding As Boolean
        Dim bIsVistaLuxe As Boolean

        Dim dblTopRail As Single
        Dim dblBottomRail As Single
        Dim dblLeftStile As Single
        Dim dblIntWidth As Single
        Dim dblIntStileWidth As Single

        For intCount = 0 To common.Windows.Count - 1

            ' The 'Modify Stiles and Rails' dimension decides whether a window takes part in the
            ' first pass. A window without this dimension, or without an answer to it, is skipped
            ' entirely.
            tmpDimension = common.Windows(intCount).Dimensions("Modify Stiles and Rails")

            ' These answers are read once per window and reused for every panel below.
            ' panelThickness is compared to 1 3/4 inch in the 96-inch stile rule and to 2 1/4 inch
            ' in the performance exception.
            panelThickness = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Unit", "Panel Thickness")
            strOperation = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Unit", "Operation")
            strPerformance = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Performance", "Performance")

            ' Used only in the entry condition below, to keep out units whose sidelite operation
            ' is 'Fixed - Direct Set'.
            strSidelitesOperation = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Unit", "Sidelite Operation")

            ' Cleared per window and then set from each panel's height, so the height rules for
            ' stiles use the panel height, not the unit height.
            dblHeight = 0

            'Modify Stiles & Rails
            If Not tmpDimension Is Nothing AndAlso Not tmpDimension.CurrentAnswer Is Nothing Then
                ' AndAlso binds tighter than Or, so this reads (answer 'Yes' AndAlso dimension
                ' visible) Or (CC_IsVistaLuxe And sidelite not 'Fixed - Direct Set'). A
                ' CC_IsVistaLuxe unit can therefore pass with another answer. The dimension and
                ' its answer must still exist because of the outer If.
                If tmpDimension.CurrentAnswer.ToString = "Yes" AndAlso tmpDimension.Visible Or (CC_IsVistaLuxe(common.Windows(intCount)) And strSidelitesOperation <> "Fixed - Direct Set") Then

                    ' Cleared per window, not per panel. If no branch below assigns
                    ' haveStilesAndRailsText for a panel, that panel keeps the value of the
                    ' previous panel of the same window. An empty value matches neither the VENT
                    ' test nor the STAT test.
                    haveStilesAndRailsText = ""
                    strLeftRightCenter = ""

                    bIsStileRailLess = CSSharedFunctions.CC_IsStileRailLess(common.Windows(intCount))

                    ' The certification warning is raised for stile-and-rail-less units whose
                    ' performance is anything other than 'Standard Performance'. The only
                    ' exception is 'Impact Missile D - Zone 3' combined with 'Outswing' and a 2
                    ' 1/4 inch panel. For example, an inswing unit with that same impact rating is
                    ' still flagged.
                    If bIsStileRailLess _
                    And strPerformance <> "Standard Performance" _
                    And Not (strPerformance = "Impact Missile D - Zone 3" And strOperation = "Outswing" And panelThickness = "2 1/4""") _
                    Then

                        bIsExteriorFrench = True

                    End If

                    ' Each panel of the window is checked on its own, and flags from all panels
                    ' and windows accumulate.
                    For Each tmpWindow As Window In common.Windows(intCount).SubUnits.GetByType(SubUnitTypes.Panel)

                        ' These product tests are repeated for every panel, but they depend only
                        ' on the window, so they give the same result for each panel.
                        bIsFolder = CSSharedFunctions.CC_IsFoldingDoor(common.Windows(intCount))
                        bIsFolding = CSSharedFunctions.CC_IsFoldingWindow(common.Windows(intCount))
                        bIsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(common.Windows(intCount))
                        bIsSliding = CSSharedFunctions.CC_IsSlidingDoor(common.Windows(intCount))
                        bIsPivot = CSSharedFunctions.CC_IsPivotDoor(common.Windows(intCount))
                        ' bIsVistaLuxe comes from CC_IsVistaLuxeAL, not CC_IsVistaLuxe. Its only
                        ' use is to exempt units from the pivot minimums.
                        bIsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxeAL(common.Windows(intCount))
                        bIsComplementaryProducts = CSSharedFunctions.CC_IsComplementaryProducts(common.Windows(intCount))

                        ' Panel height feeds the 96-inch and 120-inch stile rules further down.
                        dblHeight = tmpWindow.Height

                        ' Classifies the panel as VENT or STAT, which selects the minimum used
                        ' below: 2.82 for VENT pieces and 2.59 for STAT pieces. The first matching
                        ' product test wins, so a unit that is both a folder and an exterior door
                        ' is treated as VENT.
                        If bIsFolder Then
                            haveStilesAndRailsText = "VENT"
                        ElseIf bIsFolding Then
                            haveStilesAndRailsText = "STAT"
                        ElseIf CC_IsExteriorDoor(common.Windows(intCount)) Then
                            ' Hinging is held as Object and compared to strings by late binding.
                            ' For a one-wide door, 'S' or 'SDLT' makes the single panel STAT and
                            ' any other value makes it VENT.
                            Dim strHinging As Object = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Unit", "Hinging")

                            If CC_IsOneWide(common.Windows(intCount)) Then
                                If strHinging = "S" Or strHinging = "SDLT" Then
                                    haveStilesAndRailsText = "STAT"
                                Else
                                    haveStilesAndRailsText = "VENT"
                                End If
                            Else
                                ' For multi-panel exterior doors the slab name picks the position
                                ' passed to the lookup. Any panel not named 'Left Slab' or 'Right
                                ' Slab' is treated as 'Center'.
                                If tmpWindow.SubUnitName = "Left Slab" Then
                                    strLeftRightCenter = "Left"
                                ElseIf tmpWindow.SubUnitName = "Right Slab" Then
                                    strLeftRightCenter = "Right"
                                Else
                                    strLeftRightCenter = "Center"
                                End If

                                ' The lookup is keyed by hinging, slab position and operation.
                                ' Only an exact 'Stationary' result makes the panel STAT; every
                                ' other result, including an empty one, makes it VENT.
                                Dim strVentStat As String = CommonConstants.PK_LookupAttribute(common.Windows(intCount), "287", strHinging, strLeftRightCenter, strOperation)

                                If strVentStat = "Stationary" Then

                                    haveStilesAndRailsText = "STAT"

                                Else
                                    haveStilesAndRailsText = "VENT"
                                End If
                            End If

                        ElseIf CC_IsSwingingDoorTransom(common.Windows(intCount)) Then

                            ' Swinging door transom panels are always STAT, so they are held to
                            ' the 2.59 minimum.
                            haveStilesAndRailsText = "STAT"

                        End If

                        'PMP-1655
                        If bIsComplementaryProducts And CC_IsExteriorDoor(common.Windows(intCount)) And CC_IsVistaLuxe(common.Windows(intCount)) Then
                            ' bIsRailLess is never cleared inside the loops. One matching window
                            ' therefore switches the later 96-inch message to its first wording
                            ' for the whole run.
                            bIsRailLess = True
                        End If

                        ' FindSubUnits is called with an empty filter. Each subunit it returns is
                        ' matched by name, and names not listed in the Select Case are ignored.
                        For Each tmp As Window In FindSubUnits(tmpWindow, "")

                            Select Case tmp.SubUnitName
                                Case "Head Rail"

                                    dblTopRail = 999

                                    'value in field.  Non-slider
                                    If Not tmp.Dimensions("Overall Rail Width") Is Nothing Then
                                        ' The head rail maximum is 24 inches for every product
                                        ' type. This test runs before, and independently of, the
                                        ' minimum tests below.
                                        If tmp.Dimensions("Overall Rail Width").Value > 24 Then bIsRailTooWide = True

                                        ' Only one minimum applies to each head rail, chosen in
                                        ' this order: multi-slide, sliding, pivot (unless
                                        ' CC_IsVistaLuxeAL), then the VENT or STAT minimum.
                                        If bIsMultiSlide Then
                                            ' A value below 2.828125 (2-53/64) is still accepted
                                            ' when rounding it with MathHelpers.SIXTY_FOURTH gives
                                            ' exactly 2.828125. For example, 2.82 times 64 is
                                            ' 180.48, which gives 180/64 = 2.8125 and is flagged;
                                            ' a value that rounds to 181/64 passes. On head rails
                                            ' this failure sets bIsInteriorPanelOpsTooTall.
                                            If tmp.Dimensions("Overall Rail Width").Value < 2.828125 AndAlso Not SinglesAreEqual(2.828125, MathHelpers.Round(tmp.Dimensions("Overall Rail Width").Value, MathHelpers.SIXTY_FOURTH)) Then
                                                bIsInteriorPanelOpsTooTall = True
                                            End If
                                        ElseIf bIsSliding Then
                                            If tmp.Dimensions("Overall Rail Width").Value < 2.828125 AndAlso Not SinglesAreEqual(2.828125, MathHelpers.Round(tmp.Dimensions("Overall Rail Width").Value, MathHelpers.SIXTY_FOURTH)) Then
                                                bIsInteriorPanelOpsTooTall = True
                                            End If
                                        ElseIf bIsPivot And Not bIsVistaLuxe Then
                                            ' The pivot minimum is 4.5625 (4-9/16) with no
                                            ' rounding allowance, so 4.56 is flagged.
                                            If tmp.Dimensions("Overall Rail Width").Value < 4.5625 Then
                                                bIsPivotTooShort = True
                                            End If
                                        ElseIf tmp.Dimensions("Overall Rail Width").Value < 2.82 And haveStilesAndRailsText = "VENT" Then
                                            bIsVentTooShort = True
                                        ElseIf tmp.Dimensions("Overall Rail Width").Value < 2.59 And haveStilesAndRailsText = "STAT" Then
                                            bIsStationaryTooShort = True
                                        End If

                                    End If

                                Case "Sill Rail"

                                    dblBottomRail = 999

                                    'value in field.  Non-slider
                                    If Not tmp.Dimensions("Overall Rail Width") Is Nothing Then

                                        ' The sill rail maximum is the same 24 inches as the head
                                        ' rail.
                                        If tmp.Dimensions("Overall Rail Width").Value > 24 Then bIsRailTooWide = True

                                        If bIsMultiSlide Then
                                            ' On multi-slide units the sill minimum is 4.53125
                                            ' (4-17/32), again with the sixty-fourth rounding
                                            ' allowance, and a failure sets
                                            ' bIsInteriorPanelOpsTooShort.
                                            If tmp.Dimensions("Overall Rail Width").Value < 4.53125 AndAlso Not SinglesAreEqual(4.53125, MathHelpers.Round(tmp.Dimensions("Overall Rail Width").Value, MathHelpers.SIXTY_FOURTH)) Then
                                                bIsInteriorPanelOpsTooShort = True
                                            End If
                                        ElseIf bIsSliding Then
                                            If tmp.Dimensions("Overall Rail Width").Value < 2.828125 AndAlso Not SinglesAreEqual(2.828125, MathHelpers.Round(tmp.Dimensions("Overall Rail Width").Value, MathHelpers.SIXTY_FOURTH)) Then
                                                bIsInteriorPanelOpsTooTall = True
                                            End If
                                        ElseIf bIsPivot And Not bIsVistaLuxe Then
                                            If tmp.Dimensions("Overall Rail Width").Value < 4.5625 Then
                                                bIsPivotTooShort = True
                                            End If
                                        ElseIf tmp.Dimensions("Overall Rail Width").Value < 4.53 And Not (bIsFolding Or bIsFolder And bIsNonEditor) And haveStilesAndRailsText <> "STAT" Then
                                            bIsPivotTooShort = True
                                        ElseIf tmp.Dimensions("Overall Rail Width").Value < 2.82 And haveStilesAndRailsText = "VENT" Then
                                            bIsVentTooShort = True
                                        ElseIf tmp.Dimensions("Overall Rail Width").Value < 2.59 And haveStilesAndRailsText = "STAT" Then
                                            bIsStationaryTooShort = True
                                        End If

                                    End If

                                Case "Left Stile", "Right Stile"

                                    dblLeftStile = 999

                                    'value in field.  Non-slider
                                    If Not (tmp.Dimensions("Overall Stile Width") Is Nothing) Then
                                        ' The stile maximum depends on sliding: 8 inches for
                                        ' non-sliding units (bIsStileTooWide) and 24 inches for
                                        ' sliding units (bIsCustomPanelStileTooBig). Left and
                                        ' right stiles share one set of flags.
                                        If bIsSliding = False And tmp.Dimensions("Overall Stile Width").Value > 8 Then
                                            bIsStileTooWide = True
                                        ElseIf bIsSliding = True And tmp.Dimensions("Overall Stile Width").Value > 24 Then
                                            bIsCustomPanelStileTooBig = True
                                        End If

                                        If bIsMultiSlide Then
                                            ' Multi-slide stiles use the 2.828125 minimum with the
                                            ' sixty-fourth rounding allowance. Sliding stiles use
                                            ' 2.984375 (2-63/64) in the same way.
                                            If tmp.Dimensions("Overall Stile Width").Value < 2.828125 AndAlso Not SinglesAreEqual(2.828125, MathHelpers.Round(tmp.Dimensions("Overall Stile Width").Value, MathHelpers.SIXTY_FOURTH)) Then
                                                bIsCustomPanelStileOps = True
                                            End If
                                        ElseIf bIsSliding Then
                                            If tmp.Dimensions("Overall Stile Width").Value < 2.984375 AndAlso Not SinglesAreEqual(2.984375, MathHelpers.Round(tmp.Dimensions("Overall Stile Width").Value, MathHelpers.SIXTY_FOURTH)) Then
                                                bIsSlidingStileTooShort = True
                                            End If
                                        ElseIf bIsPivot And Not bIsVistaLuxe Then
                                            If tmp.Dimensions("Overall Stile Width").Value < 4.5625 Then
                                                bIsPivotStileTooShort = True
                                            End If
                                        Else

                                            ' Outside multi-slide, sliding and pivot units, the
                                            ' VENT and STAT minimums apply to stiles just as they
                                            ' do to rails.
                                            If tmp.Dimensions("Overall Stile Width").Value < 2.82 And haveStilesAndRailsText = "VENT" Then
                                                bIsStileTooShort = True
                                            ElseIf tmp.Dimensions("Overall Stile Width").Value < 2.59 And haveStilesAndRailsText = "STAT" Then
                                                bIsStileStationaryTooShort = True
                                            End If

                                            ' The 96-inch rule applies only to VENT panels 1 3/4
                                            ' inch thick. A 100-inch panel with a 4.5 stile is
                                            ' flagged, while a 96-inch panel or a 4.53 stile is
                                            ' not.
                                            If tmp.Dimensions("Overall Stile Width").Value < 4.53 And dblHeight > 96 And panelThickness = "1 3/4""" And haveStilesAndRailsText = "VENT" Then
                                                bIsStileTooTall96 = True
                                            End If

                                            ' The 120-inch rule has no thickness or VENT/STAT
                                            ' condition. A 121-inch, 1 3/4 inch VENT panel with a
                                            ' 4.5 stile therefore sets both this flag and the
                                            ' 96-inch flag.
                                            If tmp.Dimensions("Overall Stile Width").Value < 4.53 And dblHeight > 120 Then
                                                bIsStileTooTall120 = True
                                            End If

                                        End If

                                    End If

                                Case "Intermediate Rail 1", "Intermediate Rail 2", "Intermediate Rail 3"

                                    dblIntWidth = 999

                                    'value in field.  Non-slider
                                    If Not tmp.Dimensions("Overall Intermediate Rail Width") Is Nothing Then

                                        ' Intermediate rails and stiles have an 8-inch maximum on
                                        ' every product type.
                                        If tmp.Dimensions("Overall Intermediate Rail Width").Value > 8 Then bIsIntermediateRailTooWide = True

                                        ' Multi-slide and sliding units take no intermediate
                                        ' minimum; only the 8-inch maximum above applies to them.
                                        If bIsMultiSlide Then

                                        ElseIf bIsSliding Then

                                        Else
                                            If tmp.Dimensions("Overall Intermediate Rail Width").Value < 2.82 And haveStilesAndRailsText = "VENT" Then
                                                bIsIntermediateVentTooShort = True
                                            ElseIf tmp.Dimensions("Overall Intermediate Rail Width").Value < 2.59 And haveStilesAndRailsText = "STAT" Then
                                                bIsIntermediateStationaryTooShort = True
                                            End If
                                        End If

                                    End If

                                Case "Intermediate Stile 1", "Intermediate Stile 2", "Intermediate Stile 3", "Intermediate Stile 4"

                                    'value in field.  Non-slider
                                    dblIntStileWidth = 999

                                    ' Intermediate stiles follow the same rules as intermediate
                                    ' rails, but with their own flags.
                                    If Not tmp.Dimensions("Overall Intermediate Stile Width") Is Nothing Then

                                        If tmp.Dimensions("Overall Intermediate Stile Width").Value > 8 Then bIsIntermediateStileTooWide = True

                                        If bIsMultiSlide Then

                                        ElseIf bIsSliding Then

                                        Else
                                            If tmp.Dimensions("Overall Intermediate Stile Width").Value < 2.82 And haveStilesAndRailsText = "VENT" Then
                                                bIsIntermediateStileVentTooShort = True
                                            ElseIf tmp.Dimensions("Overall Intermediate Stile Width").Value < 2.59 And haveStilesAndRailsText = "STAT" Then
                                                bIsIntermediateStileStationaryTooShort = True
                                            End If
                                        End If

                                    End If

                            End Select

                        Next

                    Next

                End If

            End If

        Next

        '*********************************
        'Check min/max rail / stile widths
        '*********************************

        If bIsRailTooWide = True Then

            ' Each flag is tested once after all windows. However many pieces or windows fail a
            ' rule, its message is added only once.
            strOverrideSizeLocal = "Custom rail dimension(s) are over maximum of 24""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        ' This message covers non-sliding stiles over 8 inches. Sliding stiles over 24 inches are
        ' reported separately through bIsCustomPanelStileTooBig.
        If bIsStileTooWide = True Then

            strOverrideSizeLocal = "Custom stile dimension(s) are over maximum of 8""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        If bIsIntermediateRailTooWide = True Then

            strOverrideSizeLocal = "Custom intermediate rail dimension(s) are over maximum of 8""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        If bIsIntermediateStileTooWide = True Then

            strOverrideSizeLocal = "Custom intermediate stile dimension(s) are over maximum of 8""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        If bIsVentTooShort = True Then

            strOverrideSizeLocal = "Custom rail dimension(s) are under minimum of 3"" for a non-stationary panel."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                   common, _
                                                   strOverrideSize)

        End If

        If bIsStileTooShort = True Then

            strOverrideSizeLocal = "Custom stile dimension(s) are under minimum of 3"" for a non-stationary panel."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        If bIsIntermediateVentTooShort = True Then

            strOverrideSizeLocal = "Custom intermediate rail dimension(s) are under minimum of 3"" for a non-stationary panel."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        If bIsIntermediateStileVentTooShort = True Then

            strOverrideSizeLocal = "Custom intermediate stile dimension(s) are under minimum of 3"" for a non-stationary panel."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        ' The STAT flags reported from here come from the 2.59 tests on panels classified STAT.
        If bIsStationaryTooShort = True Then

            strOverrideSizeLocal = "Custom rail dimension(s) are under minimum of 2-5/8""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        If bIsStileStationaryTooShort = True Then

            strOverrideSizeLocal = "Custom stile dimension(s) are under minimum of 2-5/8""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        If bIsIntermediateStationaryTooShort = True Then

            strOverrideSizeLocal = "Custom intermediate rail dimension(s) are under minimum of 2-5/8""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        If bIsIntermediateStileStationaryTooShort = True Then

            strOverrideSizeLocal = "Custom intermediate stile dimension(s) are under minimum of 2-5/8""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        ' bIsPivotTooShort is shared by pivot head and sill rails and by the non-STAT sill test,
        ' so all of them produce this one message.
        If bIsPivotTooShort = True Then

            strOverrideSizeLocal = "Custom rail dimension(s) are under minimum of 4-9/16""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        ' The wording depends only on common.Windows(0). The first text is used when that window
        ' is not CC_IsVistaLuxe or when any window set bIsRailLess; otherwise the 5-inch,
        ' 2-1/8-inch wording is used.
        If bIsStileTooTall96 Then

            If Not CC_IsVistaLuxe(common.Windows(0)) Or bIsRailLess Then
                strOverrideSizeLocal = "Panels over 96"" with custom stile dimension(s) under 4-9/16"" must be 2-1/4"" thick."

                AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                        common, _
                                                        strOverrideSize)
            Else
                strOverrideSizeLocal = "Panels over 96"" with stile dimension(s) under 5"" must be 2-1/8"" thick."

                AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                        common, _
                                                        strOverrideSize)
            End If
        End If

        ' As above, only common.Windows(0) chooses between the 4-9/16 wording and the 5-inch
        ' wording.
        If bIsStileTooTall120 Then

            If Not CC_IsVistaLuxe(common.Windows(0)) Then
                strOverrideSizeLocal = "Custom stile dimension(s) are under minimum of 4-9/16"" for panels over 120""."

                AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                        common, _
                                                        strOverrideSize)
            Else
                strOverrideSizeLocal = "Stile dimension(s) are under minimum of 5"" for panels over 120""."

                AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                        common, _
                                                        strOverrideSize)
            End If

        End If

        ' bIsInteriorPanelOpsTooShort comes only from multi-slide sill rails.
        ' bIsInteriorPanelOpsTooTall, reported next, comes from multi-slide head rails and from
        ' sliding head and sill rails under 2-53/64.
        If bIsInteriorPanelOpsTooShort = True Then

            strOverrideSizeLocal = "Custom rail dimension(s) are under minimum of 4-17/32""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        If bIsInteriorPanelOpsTooTall = True Then

            strOverrideSizeLocal = "Custom rail dimension(s) are under minimum of 2-53/64""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                   common, _
                                                   strOverrideSize)
        End If

        If bIsCustomPanelStileOps = True Then

            strOverrideSizeLocal = "Custom stile dimension(s) are under minimum of 2-53/64""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        If bIsCustomPanelStileTooBig Then

            strOverrideSizeLocal = "Custom stile dimension(s) are over maximum of 24""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If


        ' Set only by sliding stiles below 2.984375 that do not round to it.
        If bIsSlidingStileTooShort Then
            strOverrideSizeLocal = "Custom stile dimension(s) are under minimum of 2-63/64""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)
        End If

        ' Raised whenever the performance condition near the top of the first pass held for any
        ' window, whatever the actual stile and rail sizes are.
        If bIsExteriorFrench Then
            strOverrideSizeLocal = "Custom Stiles and Rails for selected performance must be larger than the standard or risk certification being nullified."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        ' Pivot stiles, unlike pivot rails, have their own flag and message.
        If bIsPivotStileTooShort = True Then

            strOverrideSizeLocal = "Custom stile dimension(s) are under minimum of 4-9/16""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                    common, _
                                                    strOverrideSize)

        End If

        ' Second pass: these nine flags are cleared and reused for glass pieces of sliding, DH and
        ' transom units. In pairs they mean top rail under 3 or over 24, bottom rail under 3 or
        ' over 24, left stile under 3 or over 24, and right stile under 3 or over 24.
        ' bIsStationaryTooShort means stiles and rails are specified at all.
        bIsRailTooWide = False
        bIsStileTooWide = False
        bIsIntermediateRailTooWide = False
        bIsIntermediateStileTooWide = False

        bIsVentTooShort = False
        bIsStileTooShort = False
        bIsIntermediateVentTooShort = False
        bIsIntermediateStileVentTooShort = False

        bIsStationaryTooShort = False


        'Loop through all stiles/rails  
        For intCount = 0 To common.Windows.Count - 1

            ' And binds tighter than Or. The unit qualifies if it is a sliding door that is not a
            ' stile-and-rail overlap product, or if it is a sliding door transom, a DH product or
            ' a swinging door transom, with no overlap condition on those three.
            If CC_IsSlidingDoor(common.Windows(intCount)) And Not IsStileAndRailOverlapProduct(common.Windows(intCount)) _
            Or CC_IsSlidingDoorTransom(common.Windows(intCount)) _
            Or CC_IsDHProduct(common.Windows(intCount)) _
            Or CC_IsSwingingDoorTransom(common.Windows(intCount)) _
             Then

                Dim panelStyle As String = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Unit", "Panel Style")
                Dim haveStilesAndRails As String = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Unit", "Modify Window Stiles and Rails")

                ' Either answer brings the unit into the check. Setting bIsStationaryTooShort here
                ' means 'Specify stiles and rails.' is added for every such unit, even when every
                ' size is within limits.
                If panelStyle = "Specify Stiles and Rails" Or haveStilesAndRails = "Yes" Then

                    bIsStationaryTooShort = True

                    Dim c_Glass As New WindowList

                    ' Glass is gathered from the current window only.
                    For Each glas As Window In FindSubUnits(common.Windows(intCount), "Glass")
                        c_Glass.Add(glas)
                    Next

                    If c_Glass.Count > 0 Then
                        For Each glassPiece As WeltaRia.Window In c_Glass

                            'make sure it has stiles and rails
                            If Not glassPiece.QuestionGroups("Unit") Is Nothing AndAlso _
                               Not glassPiece.QuestionGroups("Unit").Questions("Custom Top Rail") Is Nothing AndAlso _
                               glassPiece.QuestionGroups("Unit").Questions("Custom Top Rail").Visible Then

                                ' A value is tested only when the question exists in the 'Unit'
                                ' group and is visible; hidden questions are ignored. The limits
                                ' are 3 to 24 with no rounding allowance, so a top rail of 2.99
                                ' sets bIsRailTooWide and 24.01 sets bIsStileTooWide.
                                Dim fltTop As Single = glassPiece.QuestionGroups("Unit").Questions("Custom Top Rail").CurrentFloatValue

                                If fltTop < 3 Then
                                    bIsRailTooWide = True
                                ElseIf fltTop > 24 Then
                                    bIsStileTooWide = True
                                End If

                            End If

                            If Not glassPiece.QuestionGroups("Unit") Is Nothing AndAlso _
                                Not glassPiece.QuestionGroups("Unit").Questions("Custom Bottom Rail") Is Nothing AndAlso _
                               glassPiece.QuestionGroups("Unit").Questions("Custom Bottom Rail").Visible Then

                                ' Bottom rail results go to the two intermediate flags: under 3
                                ' sets bIsIntermediateRailTooWide, over 24 sets
                                ' bIsIntermediateStileTooWide.
                                Dim fltBottom As Single = glassPiece.QuestionGroups("Unit").Questions("Custom Bottom Rail").CurrentFloatValue

                                If fltBottom < 3 Then
                                    bIsIntermediateRailTooWide = True
                                ElseIf fltBottom > 24 Then
                                    bIsIntermediateStileTooWide = True
                                End If

                            End If

                            If Not glassPiece.QuestionGroups("Unit") Is Nothing AndAlso _
                                Not glassPiece.QuestionGroups("Unit").Questions("Custom Left Stile") Is Nothing _
                                AndAlso glassPiece.QuestionGroups("Unit").Questions("Custom Left Stile").Visible Then

                                ' Left stile results: under 3 sets bIsVentTooShort, over 24 sets
                                ' bIsStileTooShort.
                                Dim fltStile As Single = glassPiece.QuestionGroups("Unit").Questions("Custom Left Stile").CurrentFloatValue

                                If fltStile < 3 Then
                                    bIsVentTooShort = True
                                ElseIf fltStile > 24 Then
                                    bIsStileTooShort = True
                                End If

                            End If

                            If Not glassPiece.QuestionGroups("Unit") Is Nothing AndAlso _
                                Not glassPiece.QuestionGroups("Unit").Questions("Custom Right Stile") Is Nothing _
                                AndAlso glassPiece.QuestionGroups("Unit").Questions("Custom Right Stile").Visible Then

                                ' Right stile results: under 3 sets bIsIntermediateVentTooShort,
                                ' over 24 sets bIsIntermediateStileVentTooShort.
                                Dim fltStile As Single = glassPiece.QuestionGroups("Unit").Questions("Custom Right Stile").CurrentFloatValue

                                If fltStile < 3 Then
                                    bIsIntermediateVentTooShort = True
                                ElseIf fltStile > 24 Then
                                    bIsIntermediateStileVentTooShort = True
                                End If

                            End If

                        Next
                    End If

                End If

            End If

        Next

        ' These messages follow the flag meanings of the second pass. For example, bIsRailTooWide
        ' now reports a top rail under the 3-inch minimum.
        If bIsRailTooWide = True Then

            strOverrideSizeLocal = "Custom top rail dimension(s) are under minimum of 3""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                   common, _
                                                   strOverrideSize)

        End If

        If bIsStileTooWide = True Then

            strOverrideSizeLocal = "Custom top rail dimension(s) are over maximum of 24""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                   common, _
                                                   strOverrideSize)

        End If

        If bIsIntermediateRailTooWide = True Then

            strOverrideSizeLocal = "Custom bottom rail dimension(s) are under minimum of 3""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                   common, _
                                                   strOverrideSize)

        End If

        If bIsIntermediateStileTooWide = True Then

            strOverrideSizeLocal = "Custom bottom rail dimension(s) are over maximum of 24""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                   common, _
                                                   strOverrideSize)

        End If

        If bIsVentTooShort = True Then

            strOverrideSizeLocal = "Custom left stile dimension(s) are under minimum of 3""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                               common, _
                                                               strOverrideSize)

        End If

        If bIsStileTooShort = True Then

            strOverrideSizeLocal = "Custom left stile rail dimension(s) are over maximum of 24""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                               common, _
                                                               strOverrideSize)

        End If

        If bIsIntermediateVentTooShort = True Then

            strOverrideSizeLocal = "Custom right stile dimension(s) are under minimum of 3""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                               common, _
                                                               strOverrideSize)

        End If

        If bIsIntermediateStileVentTooShort = True Then

            strOverrideSizeLocal = "Custom right stile dimension(s) are over maximum of 24""."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                               common, _
                                                               strOverrideSize)

        End If

        ' Added in any run where a qualifying unit has stiles and rails specified.
        If bIsStationaryTooShort = True Then

            strOverrideSizeLocal = "Specify stiles and rails."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                               common, _
                                                               strOverrideSize)

        End If

        ' Third pass: the same nine flags are cleared again and reused with the same meanings,
        ' this time for multi-slide units that are not overlap products.
        bIsRailTooWide = False
        bIsStileTooWide = False
        bIsIntermediateRailTooWide = False
        bIsIntermediateStileTooWide = False

        bIsVentTooShort = False
        bIsStileTooShort = False
        bIsIntermediateVentTooShort = False
        bIsIntermediateStileVentTooShort = False

        bIsStationaryTooShort = False

        For intCount = 0 To common.Windows.Count - 1

            If CC_IsMultiSlide(common.Windows(intCount)) And Not IsStileAndRailOverlapProduct(common.Windows(intCount)) Then

                Dim panelStyle As String = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Unit", "Panel Style")

                ' Only the 'Panel Style' answer brings a unit into this check, unlike the second
                ' pass, which also accepts 'Modify Window Stiles and Rails'.
                If panelStyle = "Specify Stiles and Rails" Then

                    bIsStationaryTooShort = True

                    Dim c_Glass As New WindowList

                    For Each glas As Window In FindSubUnits(common.Windows(intCount), "Glass")
                        c_Glass.Add(glas)
                    Next

                    If c_Glass.Count > 0 Then
                        For Each glassPiece As WeltaRia.Window In c_Glass

                            'make sure it has stiles and rails
                            If Not glassPiece.QuestionGroups("Unit") Is Nothing AndAlso _
                               Not glassPiece.QuestionGroups("Unit").Questions("Custom Top Rail") Is Nothing AndAlso _
                               glassPiece.QuestionGroups("Unit").Questions("Custom Top Rail").Visible Then

                                Dim fltTop As Single = glassPiece.QuestionGroups("Unit").Questions("Custom Top Rail").CurrentFloatValue

                                ' The multi-slide limits differ from the second pass. The top rail
                                ' and both stiles must reach 2.828125 (2-53/64), the bottom rail
                                ' must reach 4.53125 (4-17/32), and all must be at most 24. There
                                ' is no sixty-fourth rounding allowance here, so 2.825 is flagged.
                                If fltTop < 2.828125 Then
                                    bIsRailTooWide = True
                                ElseIf fltTop > 24 Then
                                    bIsStileTooWide = True
                                End If

                            End If

                            If Not glassPiece.QuestionGroups("Unit") Is Nothing AndAlso _
                                Not glassPiece.QuestionGroups("Unit").Questions("Custom Bottom Rail") Is Nothing AndAlso _
                               glassPiece.QuestionGroups("Unit").Questions("Custom Bottom Rail").Visible Then

                                Dim fltBottom As Single = glassPiece.QuestionGroups("Unit").Questions("Custom Bottom Rail").CurrentFloatValue

                                If fltBottom < 4.53125 Then
                                    bIsIntermediateRailTooWide = True
                                ElseIf fltBottom > 24 Then
                                    bIsIntermediateStileTooWide = True
                                End If

                            End If


                            If Not glassPiece.QuestionGroups("Unit") Is Nothing AndAlso _
                                Not glassPiece.QuestionGroups("Unit").Questions("Custom Left Stile") Is Nothing _
                                AndAlso glassPiece.QuestionGroups("Unit").Questions("Custom Left Stile").Visible Then

                                Dim fltStile As Single = glassPiece.QuestionGroups("Unit").Questions("Custom Left Stile").CurrentFloatValue

                                If fltStile < 2.828125 Then
                                    bIsVentTooShort = True
                                ElseIf fltStile > 24 Then
                                    bIsStileTooShort = True
                                End If

                            End If

                            If Not glassPiece.QuestionGroups("Unit") Is Nothing AndAlso _
                                Not glassPiece.QuestionGroups("Unit").Questions("Custom Right Stile") Is Nothing _
                                AndAlso glassPiece.QuestionGroups("Unit").Questions("Custom Right Stile").Visible Then

                                Dim fltStile As Single = glassPiece.QuestionGroups("Unit").Questions("Custom Right Stile").CurrentFloatValue

                                If fltStile < 2.828125 Then
                                    bIsIntermediateVentTooShort = True
                                ElseIf fltStile > 24 Then
                                    bIsIntermediateStileVentTooShort = True
                                End If

                            End If
                        Next
                    End If

                End If

            End If

        Next

        ' Reported before the size messages, so 'Specify stiles and rails.' comes first for this
        ' pass.
        If bIsStationaryTooShort = True Then

            strOverrideSizeLocal = "Specify stiles and rails."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                               common, _
                                                               strOverrideSize)

        End If

        ' These messages quote the multi-slide minimums used above, 2-53/64 and 4-17/32, with the
        ' same 24-inch maximum.
        If bIsRailTooWide Then AddWindowLimitation_Sizing_Overrideable("Custom top rail dimension(s) are under minimum of 2-53/64"".", common, strOverrideSize)
        If bIsStileTooWide Then AddWindowLimitation_Sizing_Overrideable("Custom top rail dimension(s) are over maximum of 24"".", common, strOverrideSize)
        If bIsIntermediateRailTooWide Then AddWindowLimitation_Sizing_Overrideable("Custom bottom rail dimension(s) are under minimum of 4-17/32"".", common, strOverrideSize)
        If bIsIntermediateStileTooWide Then AddWindowLimitation_Sizing_Overrideable("Custom bottom rail dimension(s) are over maximum of 24"".", common, strOverrideSize)
        If bIsVentTooShort Then AddWindowLimitation_Sizing_Overrideable("Custom left stile dimension(s) are under minimum of 2-53/64"".", common, strOverrideSize)
        If bIsStileTooShort Then AddWindowLimitation_Sizing_Overrideable("Custom left stile dimension(s) are over maximum of 24"".", common, strOverrideSize)
        If bIsIntermediateVentTooShort Then AddWindowLimitation_Sizing_Overrideable("Custom right stile dimension(s) are under minimum of 2-53/64"".", common, strOverrideSize)
        If bIsIntermediateStileVentTooShort Then AddWindowLimitation_Sizing_Overrideable("Custom right stile dimension(s) are over maximum of 24"".", common, strOverrideSize)

        ' The fourth pass reuses only these three flags. bIsRailTooWide means top rail and stiles
        ' differ, bIsStileTooWide means swinging transom stiles differ, and
        ' bIsIntermediateRailTooWide means swinging transom rails differ. The other flags keep
        ' their third-pass values but are not read again before being reset.
        bIsRailTooWide = False
        bIsStileTooWide = False
        bIsIntermediateRailTooWide = False

        ' These are declared once for the whole pass and never cleared per panel. A panel lacking
        ' one of these pieces is compared using the value left by an earlier panel, or 0 if no
        ' panel had it.
        Dim dTopRail As Single = 0
        Dim dBottomRail As Single = 0
        Dim dLeftStile As Single = 0
        Dim dRightStile As Single = 0

        Dim bIsSameSize As Boolean
        Dim bIsSameTopBottom As Boolean
        Dim bIsSameTop As Boolean

        For intCount = 0 To common.Windows.Count - 1

            tmpDimension = common.Windows(intCount).Dimensions("Modify Stiles and Rails")

            ' Only CC_IsVistaLuxe units that are not internal take part, and they must be exterior
            ' doors, swinging door transoms or overlap multi-slides. They are then checked only
            ' when 'Modify Stiles and Rails' is answered 'Yes' and visible.
            If CC_IsVistaLuxe(common.Windows(intCount)) And _
            Not CC_IsInternal(common.Windows(intCount)) And _
            (CC_IsExteriorDoor(common.Windows(intCount)) Or CC_IsSwingingDoorTransom(common.Windows(intCount)) Or (CC_IsMultiSlide(common.Windows(intCount)) And IsStileAndRailOverlapProduct(common.Windows(intCount)))) Then

                If Not tmpDimension Is Nothing AndAlso Not tmpDimension.CurrentAnswer Is Nothing AndAlso _
                    tmpDimension.CurrentAnswer.ToString = "Yes" AndAlso tmpDimension.Visible Then

                    Dim panelList As WindowList = common.Windows(intCount).SubUnits.GetByType(SubUnitTypes.Panel)


                    For Each wndPanel As Window In panelList
                        ' Unlike the earlier passes, this scans the panel's direct SubUnits rather
                        ' than FindSubUnits results.
                        For Each tmp As Window In wndPanel.SubUnits

                            Select Case tmp.SubUnitName
                                Case "Head Rail"
                                    If Not (tmp.Dimensions("Overall Rail Width") Is Nothing) Then
                                        dTopRail = tmp.Dimensions("Overall Rail Width").Value
                                    End If

                                Case "Sill Rail"
                                    If Not (tmp.Dimensions("Overall Rail Width") Is Nothing) Then
                                        dBottomRail = tmp.Dimensions("Overall Rail Width").Value
                                    End If

                                Case "Left Stile"
                                    If Not (tmp.Dimensions("Overall Stile Width") Is Nothing) Then
                                        dLeftStile = tmp.Dimensions("Overall Stile Width").Value
                                    End If

                                Case "Right Stile"
                                    If Not (tmp.Dimensions("Overall Stile Width") Is Nothing) Then
                                        dRightStile = tmp.Dimensions("Overall Stile Width").Value
                                    End If
                            End Select


                        Next

                        ' Cleared per panel so that one panel's match cannot excuse the next
                        ' panel.
                        bIsSameSize = False
                        bIsSameTop = False
                        bIsSameTopBottom = False

                        If CC_IsExteriorDoor(common.Windows(intCount)) Then
                            ' Exterior doors pass only when the top rail is exactly 3 or exactly 5
                            ' and each side stile equals it or exceeds it by 0.0625 (1/16). For
                            ' example, top 3, left 3.0625, right 3 passes; top 3, left 3, right
                            ' 3.125 fails. Any top rail other than 3 or 5 fails. The bottom rail
                            ' plays no part here.
                            If dTopRail = 3 And dLeftStile = 3 And dRightStile = 3.0625 Or dTopRail = 3 And dLeftStile = 3.0625 And dRightStile = 3 Or dTopRail = 3 And dLeftStile = 3.0625 And dRightStile = 3.0625 _
                            Or dTopRail = 3 And dLeftStile = 3 And dRightStile = 3 Then
                                bIsSameSize = True
                            ElseIf dTopRail = 5 And dLeftStile = 5 And dRightStile = 5.0625 Or dTopRail = 5 And dLeftStile = 5.0625 And dRightStile = 5 Or dTopRail = 5 And dLeftStile = 5.0625 And dRightStile = 5.0625 _
                            Or dTopRail = 5 And dLeftStile = 5 And dRightStile = 5 Then
                                bIsSameSize = True
                            End If


                            If bIsSameSize = False Then
                                bIsRailTooWide = True
                            End If

                        End If

                        'for multi slide
                        If CC_IsMultiSlide(common.Windows(intCount)) Then
                            Dim c_Hinging As String
                            Dim bIsRightLeft As Boolean = False
                            Dim bIsLeftRight As Boolean = False

                            ' The hinging text decides which panel's stile may differ from the top
                            ' rail. The branches are tested in order, so text starting with 'R'
                            ' never reaches the 'L' or 'LR' tests. 'R' exempts the first panel's
                            ' left stile, and a trailing 'L' exempts the last panel's right stile.
                            c_Hinging = CustomString("ReturnLSUnitHinging", common, common.Windows(intCount))

                            If c_Hinging.StartsWith("R") Then
                                If wndPanel Is panelList(0) Then
                                    bIsRightLeft = True
                                End If
                            ElseIf c_Hinging.EndsWith("L") Then
                                If wndPanel Is panelList(panelList.Count - 1) Then
                                    bIsLeftRight = True
                                End If
                            ElseIf c_Hinging.Contains("LR") Then
                                ' For hinging containing 'LR', the index of the last 'L' selects
                                ' two adjacent panels. The panel at that index may have any left
                                ' stile, and the next panel may have any right stile. With 'LR'
                                ' itself the index is 0, so panels 0 and 1 are exempted. The Count
                                ' guard skips this when there are fewer than index + 2 panels.
                                Dim intIndexOfR As Integer = c_Hinging.LastIndexOf("L")
                                If panelList.Count >= (intIndexOfR + 2) Then
                                    If wndPanel Is panelList(intIndexOfR) Then
                                        bIsRightLeft = True
                                    End If
                                    If wndPanel Is panelList(intIndexOfR + 1) Then
                                        bIsLeftRight = True
                                    End If
                                End If
                            End If


                            ' Each stile must equal the top rail exactly unless it was exempted
                            ' above. If the unit is also an exterior door, bIsSameSize may already
                            ' be True from that test, and then this test cannot flag it.
                            If (dLeftStile = dTopRail Or bIsRightLeft = True) And (dRightStile = dTopRail Or bIsLeftRight = True) Then
                                bIsSameSize = True
                            End If

                            If bIsSameSize = False Then
                                bIsRailTooWide = True
                            End If

                        End If

                        'for swing doors
                        If CC_IsSwingingDoorTransom(common.Windows(intCount)) Then
                            ' Swinging door transoms need both stiles at 3 or both at 5. Equal
                            ' stiles of any other width, such as 4 and 4, still fail.
                            If dLeftStile = 3 And dRightStile = 3 Or dLeftStile = 5 And dRightStile = 5 Then
                                bIsSameTop = True
                            End If

                            If bIsSameTop = False Then
                                bIsStileTooWide = True
                            End If

                        End If

                        'for swing doors
                        If CC_IsSwingingDoorTransom(common.Windows(intCount)) Then
                            ' The same 3-or-5 rule applies to the top and bottom rails as a pair.
                            If dTopRail = 3 And dBottomRail = 3 Or dTopRail = 5 And dBottomRail = 5 Then
                                bIsSameTopBottom = True
                            End If

                            If bIsSameTopBottom = False Then
                                bIsIntermediateRailTooWide = True
                            End If
                        End If

                    Next
                End If
            End If
        Next

        If bIsRailTooWide = True Then

            strOverrideSizeLocal = "Top rail and side stiles must be the same size."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                               common, _
                                                               strOverrideSize)

        End If

        If bIsStileTooWide = True Then

            strOverrideSizeLocal = "Side stiles must be the same size."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                               common, _
                                                               strOverrideSize)

        End If

        If bIsIntermediateRailTooWide = True Then

            strOverrideSizeLocal = "Top and bottom rails must be the same size."

            AddWindowLimitation_Sizing_Overrideable(strOverrideSizeLocal, _
                                                               common, _
                                                               strOverrideSize)

        End If

        ' The fifth pass reuses bIsRailTooWide alone, to record that some intermediate rail cannot
        ' sit at its requested location.
        bIsRailTooWide = False

        Dim bHaveIR1 As Boolean
        Dim bHaveIR2 As Boolean
        Dim bHaveIR3 As Boolean

        'check to see what the intermediate rail location limits are
        For intCount = 0 To common.Windows.Count - 1

            ' Matches any ProductType text containing 'Stile'.
            If common.Windows(intCount).ProductType.ToString.Contains("Stile") Then

                For Each tmpSubUnit As AWindow In common.Windows(intCount).SubUnits.GetByType(SubUnitTypes.Panel)

                    dblHeight = tmpSubUnit.Height
                    ' The sticking width from GetSRPanelStickingWidth for this panel is part of
                    ' the expected rail location below.
                    stickingWidth = CSSharedFunctions.GetSRPanelStickingWidth(tmpSubUnit)

                    ' All widths and locations start at 0 for each panel, so a missing dimension
                    ' counts as 0 in the checks that follow.
                    Dim headWidth As Single = 0
                    Dim sillWidth As Single = 0
                    Dim intWidth As Single = 0
                    Dim int2Width As Single = 0
                    Dim int3Width As Single = 0

                    Dim headOverallWidth As Single = 0
                    Dim sillOverallWidth As Single = 0
                    Dim intOverallWidth As Single = 0
                    Dim int2OverallWidth As Single = 0
                    Dim int3OverallWidth As Single = 0

                    Dim intLocation As Single = 0
                    Dim int2Location As Single = 0
                    Dim int3Location As Single = 0

                    Dim intRailLocFromBottom As Single = 0
                    Dim int2RailLocFromBottom As Single = 0
                    Dim int3RailLocFromBottom As Single = 0

                    bHaveIR1 = False
                    bHaveIR2 = False
                    bHaveIR3 = False

                    ' The presence flags are set only when an intermediate rail of that name is
                    ' among the subunits returned for 'Rail'.
                    For Each tmpSubunit2 As AWindow In FindSubUnits(tmpSubUnit, "Rail")

                        Select Case tmpSubunit2.SubUnitName
                            Case "Head Rail"
                                If Not tmpSubunit2.Dimensions("Rail Face") Is Nothing Then headWidth = tmpSubunit2.Dimensions("Rail Face").Value
                                If Not tmpSubunit2.Dimensions("Overall Rail Width") Is Nothing Then headOverallWidth = tmpSubunit2.Dimensions("Overall Rail Width").Value
                            Case "Sill Rail"
                                If Not tmpSubunit2.Dimensions("Rail Face") Is Nothing Then sillWidth = tmpSubunit2.Dimensions("Rail Face").Value
                                If Not tmpSubunit2.Dimensions("Overall Rail Width") Is Nothing Then sillOverallWidth = tmpSubunit2.Dimensions("Overall Rail Width").Value

                            Case "Intermediate Rail 1"
                                bHaveIR1 = True
                                If Not tmpSubunit2.Dimensions("Intermediate Rail Face") Is Nothing Then intWidth = tmpSubunit2.Dimensions("Intermediate Rail Face").Value
                                If Not tmpSubunit2.Dimensions("Overall Intermediate Rail Width") Is Nothing Then intOverallWidth = tmpSubunit2.Dimensions("Overall Intermediate Rail Width").Value
                                If Not tmpSubunit2.Dimensions("Intermediate Rail Location") Is Nothing Then intLocation = tmpSubunit2.Dimensions("Intermediate Rail Location").Value
                                If Not tmpSubunit2.Dimensions("Intermediate Rail Location from Bottom of Slab") Is Nothing Then intRailLocFromBottom = tmpSubunit2.Dimensions("Intermediate Rail Location from Bottom of Slab").Value

                            Case "Intermediate Rail 2"
                                bHaveIR2 = True
                                If Not tmpSubunit2.Dimensions("Intermediate Rail Face") Is Nothing Then int2Width = tmpSubunit2.Dimensions("Intermediate Rail Face").Value
                                If Not tmpSubunit2.Dimensions("Overall Intermediate Rail Width") Is Nothing Then int2OverallWidth = tmpSubunit2.Dimensions("Overall Intermediate Rail Width").Value
                                If Not tmpSubunit2.Dimensions("Intermediate Rail Location") Is Nothing Then int2Location = tmpSubunit2.Dimensions("Intermediate Rail Location").Value
                                If Not tmpSubunit2.Dimensions("Intermediate Rail Location from Bottom of Slab") Is Nothing Then int2RailLocFromBottom = tmpSubunit2.Dimensions("Intermediate Rail Location from Bottom of Slab").Value

                            Case "Intermediate Rail 3"
                                bHaveIR3 = True
                                If Not tmpSubunit2.Dimensions("Intermediate Rail Face") Is Nothing Then int3Width = tmpSubunit2.Dimensions("Intermediate Rail Face").Value
                                If Not tmpSubunit2.Dimensions("Overall Intermediate Rail Width") Is Nothing Then int3OverallWidth = tmpSubunit2.Dimensions("Overall Intermediate Rail Width").Value
                                If Not tmpSubunit2.Dimensions("Intermediate Rail Location") Is Nothing Then int3Location = tmpSubunit2.Dimensions("Intermediate Rail Location").Value
                                If Not tmpSubunit2.Dimensions("Intermediate Rail Location from Bottom of Slab") Is Nothing Then int3RailLocFromBottom = tmpSubunit2.Dimensions("Intermediate Rail Location from Bottom of Slab").Value

                        End Select

                    Next


                    If bHaveIR1 = True Then

                        ' Rail 1 must meet three conditions. Its location from bottom must equal
                        ' sill face + location + rail face + sticking width, within
                        ' SinglesAreEqual. It must sit above sill overall + its own overall width.
                        ' It must sit below rail 2's location minus rail 2's overall width, or,
                        ' when rail 2 has no width, below height minus head overall. Example: 4 +
                        ' 30 + 3 + 0.5 = 37.5, which passes with sill overall 5, overall 4, height
                        ' 80, head overall 5 and no rail 2.
                        If SinglesAreEqual(sillWidth + intLocation + intWidth + stickingWidth, intRailLocFromBottom) AndAlso _
                            intRailLocFromBottom > (sillOverallWidth + intOverallWidth) AndAlso _
                            (int2OverallWidth > 0 And intRailLocFromBottom < (int2RailLocFromBottom - int2OverallWidth) Or int2OverallWidth <= 0 And intRailLocFromBottom < (dblHeight - headOverallWidth)) Then
                            'do nothing, proceed
                        Else
                            bIsRailTooWide = True
                        End If
                    End If


                    If bHaveIR2 = True Then
                        ' Rail 2 repeats the test with its own values. It must sit above rail 1's
                        ' location plus rail 2's overall width, and below rail 3, or below the
                        ' head when rail 3 has no width.
                        If SinglesAreEqual(sillWidth + int2Location + int2Width + stickingWidth, int2RailLocFromBottom) AndAlso _
                            int2RailLocFromBottom > (intRailLocFromBottom + int2OverallWidth) AndAlso _
                            (int3OverallWidth > 0 And int2RailLocFromBottom < (int3RailLocFromBottom - int3OverallWidth) Or int3OverallWidth <= 0 And int2RailLocFromBottom < (dblHeight - headOverallWidth)) Then
                            'do nothing, proceed
                        Else
                            bIsRailTooWide = True
                        End If

                    End If

                    If bHaveIR3 = True Then
                        ' Rail 3 has no rail above it, so its upper bound is always panel height
                        ' minus head overall width.
                        If SinglesAreEqual(sillWidth + int3Location + int3Width + stickingWidth, int3RailLocFromBottom) AndAlso _
                            int3RailLocFromBottom > (int2RailLocFromBottom + int3OverallWidth) AndAlso int3RailLocFromBottom < (dblHeight - headOverallWidth) Then
                            'do nothing, proceed
                        Else
                            bIsRailTooWide = True
                        End If

                    End If

                    ' Once any rail fails, the GoTo jumps to the outer Next and skips the window's
                    ' remaining panels. The flag stays set, so every later window also leaves
                    ' after its first panel.
                    If bIsRailTooWide = True Then
                        GoTo ExitLoop
                    End If

                Next

            End If

ExitLoop:
        Next

        If bIsRailTooWide Then
            ' Added once after all windows, as a hard limitation rather than an overrideable
            ' sizing one.
            AddWindowLimitation_Hard("There is at least one Intermediate Rail that cannot be placed at the requested Location from Bottom of Slab.", common)
        End If

        bIsRailTooWide = False

        'PMP-2297
        For intCount = 0 To common.Windows.Count - 1

            ' Sixth pass: only windows with a mantel chosen are checked, meaning an answer that is
            ' neither empty nor 'No Mantel'.
            Dim strMantel As String = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Hardware-Accessories", "Mantel")

            If strMantel <> "" And strMantel <> "No Mantel" Then
                Dim strLockHeight As String = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Hardware-Accessories", "Lock Height")

                Dim dblLockHeight As Single = 0
                Dim dblMinOGToLockDistance As Single = 6

                ' Only these three lock-height answers map to a height. Any other answer leaves 0,
                ' and the test below then skips the window.
                Select Case strLockHeight
                    Case "Standard Lock Height"
                        dblLockHeight = 42
                    Case "54"" Lock Height"
                        dblLockHeight = 54
                    Case "16"" Lock Height"
                        dblLockHeight = 16
                End Select


                If dblLockHeight > 0 Then
                    For Each wndPanel As AWindow In common.Windows.Item(intCount).SubUnits.GetByType(SubUnitTypes.Panel)
                        Dim dblIRLoc As Single = 0


                        For Each tmpSubunit2 As AWindow In FindSubUnits(wndPanel, "Rail")
                            Select Case tmpSubunit2.SubUnitName
                                Case "Intermediate Rail 1"
                                    ' Only 'Intermediate Rail 1' is checked. If it lacks the
                                    ' location dimension, dblIRLoc stays 0; 0 minus the lock
                                    ' height is below 6, so the panel is flagged. Example: lock
                                    ' height 42 with the rail at 46 gives 4 and is flagged, while
                                    ' at 48 the gap is exactly 6 and passes.
                                    If Not tmpSubunit2.Dimensions("Intermediate Rail Location from Bottom of Slab") Is Nothing Then dblIRLoc = tmpSubunit2.Dimensions("Intermediate Rail Location from Bottom of Slab").Value

                                    If dblIRLoc - dblLockHeight < dblMinOGToLockDistance Then
                                        bIsRailTooWide = True
                                        ' Leaves the rail loop for this panel. The check at
                                        ' FinishFunction then skips the window's remaining panels.
                                        GoTo FinishFunction
                                    End If

                            End Select
                        Next

FinishFunction:

                        If bIsRailTooWide = True Then
                            GoTo FinishLoop
                        End If

                    Next

                End If

            End If
FinishLoop:
        Next

        ' Added once after all windows, as an overrideable sizing limitation.
        If bIsRailTooWide = True Then
            AddWindowLimitation_Sizing_Overrideable("Milenix recommends use of a Mantel only on Intermediate Rails that are above the Lock Height by 6 Inches.", _
                                                    common, _
                                                    strOverrideSize)
        End If


        ' The seventh pass reuses six flags. bIsRailTooWide means wood panel under 5 7/8,
        ' bIsIntermediateStileTooWide extruded under 8, and bIsStileTooShort extruded over 34 by
        ' 70. bIsVentTooShort means flat wood over 48 by 96, bIsStileTooWide other wood over 42 by
        ' 96, and bIsIntermediateRailTooWide glass under 4.
        bIsRailTooWide = False
        bIsStileTooWide = False
        bIsIntermediateRailTooWide = False
        bIsIntermediateStileTooWide = False
        bIsVentTooShort = False
        bIsStileTooShort = False

        'check min and max sizes.  Then check glass size
        For intCount = 0 To common.Windows.Count - 1

            ' Read once per window, before the shape test, and applied to every panel of the
            ' window.
            Dim sashMaterial As String = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Unit", "Sash Material")
            Dim glassType As String = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Glass", "Glass")
            Dim panelProfile As String = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Unit", "Panel Profile")

            ' A window that is CC_IsOtherShape, or whose ProductType text lacks 'Stile', falls
            ' through to the stand-alone panel insert test instead.
            If Not CC_IsOtherShape(common.Windows(intCount)) AndAlso common.Windows(intCount).ProductType.ToString.Contains("Stile") Then

                For Each tmpSubUnit As AWindow In common.Windows(intCount).SubUnits.GetByType(SubUnitTypes.Panel)

                    For Each tmpSubunit2 As AWindow In FindSubUnits(tmpSubUnit, "Wood Panel")

                        ' Any material other than 'Extruded' gets the 5.875 minimum on width or
                        ' height, but only 'Wood' gets a maximum below. For example, a 60 by 100
                        ' panel of another non-extruded material raises no message.
                        If sashMaterial <> "Extruded" Then
                            If tmpSubunit2.Width < 5.875 Or tmpSubunit2.Height < 5.875 Then
                                bIsRailTooWide = True
                            End If
                        ElseIf sashMaterial = "Extruded" Then
                            If tmpSubunit2.Width < 8 Or tmpSubunit2.Height < 8 Then
                                bIsIntermediateStileTooWide = True
                            End If
                            If tmpSubunit2.Width > 34 Or tmpSubunit2.Height > 70 Then
                                bIsStileTooShort = True
                            End If
                        End If
                        If sashMaterial = "Wood" Then
                            ' A 'Flat' profile allows up to 48 wide and any other profile up to 42
                            ' wide; both allow 96 tall. A 45-wide raised panel is flagged, but a
                            ' 45-wide flat panel is not.
                            If panelProfile = "Flat" Then
                                If tmpSubunit2.Width > 48 Or tmpSubunit2.Height > 96 Then
                                    bIsVentTooShort = True
                                End If
                            Else
                                If tmpSubunit2.Width > 42 Or tmpSubunit2.Height > 96 Then
                                    bIsStileTooWide = True
                                End If
                            End If
                        End If

                    Next

                    ' Glass is checked only when a glass type is chosen and it does not contain
                    ' 'No Glass'. Each Glass object's DOHeight and DOWidth must both be at least
                    ' 4.
                    If Not glassType.Contains("No Glass") And glassType <> "" Then
                        For Each glassUnit As AWindow In FindSubUnits(tmpSubUnit, "Glass")
                            For Each glas As Glass In glassUnit.glass
                                If glas.DOHeight < 4 Or glas.DOWidth < 4 Then

                                    bIsIntermediateRailTooWide = True

                                End If
                            Next
                        Next
                    End If

                Next

            ElseIf CC_IsStandAloneComponentPartsPanelInsert(common.Windows(intCount)) Then

                Dim sPanelInsertMaterial As String = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Component Parts", "Panel Insert Material")
                Dim sPanelInsertProfile As String = GetQuestionCurrentBackEndValue(common.Windows(intCount), "Component Parts", "Wood Panel Insert Profile")

                ' Stand-alone panel inserts are sized by the whole window. 'Metal Exterior/Wood
                ' Interior' takes the extruded limits of 8 minimum and 34 by 70 maximum; any other
                ' material takes the 5.875 minimum.
                If sPanelInsertMaterial = "Metal Exterior/Wood Interior" Then

                    If common.Windows(intCount).Width < 8 Or common.Windows(intCount).Height < 8 Then
                        bIsIntermediateStileTooWide = True
                    End If
                    If common.Windows(intCount).Width > 34 Or common.Windows(intCount).Height > 70 Then
                        bIsStileTooShort = True
                    End If

                Else


                    If common.Windows(intCount).Width < 5.875 Or common.Windows(intCount).Height < 5.875 Then
                        bIsRailTooWide = True
                    End If

                End If

                ' The profile maximum applies whatever the material, so a metal insert is also
                ' held to 48 by 96 or 42 by 96.
                If sPanelInsertProfile.Contains("Flat") Then

                    If common.Windows(intCount).Width > 48 Or common.Windows(intCount).Height > 96 Then
                        bIsVentTooShort = True
                    End If

                Else

                    If common.Windows(intCount).Width > 42 Or common.Windows(intCount).Height > 96 Then
                        bIsStileTooWide = True
                    End If

                End If

            End If

        Next

        ' The six messages are added in this fixed order, each at most once, after all windows.
        If bIsRailTooWide Then AddWindowLimitation_Sizing_Overrideable("Wood Panel Size is under minimum of 5 7/8"".", common, strOverrideSize)
        If bIsStileTooWide Then AddWindowLimitation_Sizing_Overrideable("Wood Raised Panel Size is greater than maximum width of 42"" or height of 96"".", common, strOverrideSize)
        If bIsIntermediateRailTooWide Then AddWindowLimitation_Sizing_Overrideable("Glass DLO is under minimum of 4"".", common, strOverrideSize)
        If bIsIntermediateStileTooWide Then AddWindowLimitation_Sizing_Overrideable("Extruded Panel Size is under minimum of 8"".", common, strOverrideSize)
        If bIsVentTooShort Then AddWindowLimitation_Sizing_Overrideable("Wood Flat Panel Size is greater than maximum width of 48"" or height of 96"".", common, strOverrideSize)
        If bIsStileTooShort Then AddWindowLimitation_Sizing_Overrideable("Extruded Panel Size is greater than maximum width of 34"" or height of 70"".", common, strOverrideSize)

        ' Eighth pass: bFirstTime now marks that the arch/circle error has been added, and
        ' bIsRailTooWide marks that any window has failed.
        bFirstTime = False
        bIsRailTooWide = False

        Dim c_strRailLimitError As String

        'PMP-1932 
        For intCount = 0 To common.Windows.Count - 1
            c_strRailLimitError = ""

            ' Only arch and circle shapes with a 'StileAndRail' product type and at least one
            ' subunit are checked.
            If common.Windows(intCount).Shape = WindowTypes.Arch Or _
                common.Windows(intCount).Shape = WindowTypes.Circle Then
                If common.Windows(intCount).ProductType.ToString.Contains("StileAndRail") AndAlso common.Windows(intCount).SubUnits.Count > 0 Then

                    For intsubunit As Integer = 0 To common.Windows(intCount).SubUnits.Count - 1
                        Dim c_leftstileX As Single, c_rightstileX As Single
                        Dim c_OpeningStartX As Single, c_OpeningEndX As Single

                        ' Each subunit whose name contains 'Slab' is checked on its own, with its
                        ' four coordinates cleared to 0 first.
                        If common.Windows(intCount).SubUnits(intsubunit).SubUnitName.Contains("Slab") Then

                            c_leftstileX = 0.0
                            c_rightstileX = 0.0
                            c_OpeningStartX = 0.0
                            c_OpeningEndX = 0.0

                            If common.Windows(intCount).SubUnits(intsubunit).SubUnits.Count > 0 Then
                                For intpanel As Integer = 0 To common.Windows(intCount).SubUnits(intsubunit).SubUnits.Count - 1
                                    Select Case common.Windows(intCount).SubUnits(intsubunit).SubUnits(intpanel).SubUnitName
                                        Case "Left Stile"
                                            ' The inner edges are the left stile's EndX and the
                                            ' right stile's StartX; the opening's StartX and EndX
                                            ' are compared with them.
                                            c_leftstileX = common.Windows(intCount).SubUnits(intsubunit).SubUnits(intpanel).EndX

                                        Case "Right Stile"
                                            c_rightstileX = common.Windows(intCount).SubUnits(intsubunit).SubUnits(intpanel).StartX

                                        Case "Opening"
                                            c_OpeningStartX = common.Windows(intCount).SubUnits(intsubunit).SubUnits(intpanel).StartX
                                            c_OpeningEndX = common.Windows(intCount).SubUnits(intsubunit).SubUnits(intpanel).EndX

                                    End Select
                                Next
                            End If

                            ' A coordinate of exactly 0 is treated as missing and skips the test.
                            ' The opening must reach the stiles to within 0.01. With left stile
                            ' EndX 4.0 and opening StartX 3.5, 3.99 > 3.5, so the error is set; an
                            ' opening StartX of 3.995 passes.
                            If c_leftstileX <> 0.0 And c_rightstileX <> 0.0 And c_OpeningStartX <> 0.0 And c_OpeningEndX <> 0.0 AndAlso _
                                                                                (c_leftstileX - 0.01 > c_OpeningStartX Or c_rightstileX + 0.01 < c_OpeningEndX) Then

                                c_strRailLimitError = "Inside edge of the Head Rail does not meet into the Stile.  Radius may be too small...increase the Width, Short Side, or Radius Dimensions."

                            End If

                        End If
                    Next

                End If

            End If

            ' c_strRailLimitError is cleared per window but bIsRailTooWide is not. bFirstTime lets
            ' only the first failing window add its hard limitation.
            If c_strRailLimitError <> "" Then bIsRailTooWide = True

            If bIsRailTooWide = True And bFirstTime = False Then
                bFirstTime = True
                AddWindowLimitation_Hard(c_strRailLimitError, common)
            End If

        Next

        'PMP-1538
        bIsRailTooWide = False

        ' Ninth pass: for multi-slide overlap units that are not corner sections, only the first
        ' glass piece is examined, because both exits below leave the loop after it.
        For intCount = 0 To common.Windows.Count - 1
            If CC_IsMultiSlide(common.Windows(intCount)) And IsStileAndRailOverlapProduct(common.Windows(intCount)) And Not CC_IsCornerSection(common.Windows(intCount)) Then
                Dim c_XX As String, c_YY As String, c_ZZ As String, c_GG As String

                For Each c_glasspiece As AWindow In FindSubUnits(common.Windows(intCount), "Glass")
                    c_XX = GetQuestionCurrentBackEndValue(c_glasspiece, "Unit", "Specify Top Rail", False)
                    c_YY = GetQuestionCurrentBackEndValue(c_glasspiece, "Unit", "Specify Left Stile", False)
                    c_ZZ = GetQuestionCurrentBackEndValue(c_glasspiece, "Unit", "Specify Right Stile", False)
                    c_GG = GetQuestionCurrentBackEndValue(c_glasspiece, "Unit", "Specify Bottom Rail", False)

                    ' If the first glass piece has every Specify answer empty or containing
                    ' 'Standard', the window is left without raising anything.
                    If (c_XX = "" Or c_XX.Contains("Standard")) And _
                        (c_YY = "" Or c_YY.Contains("Standard")) And _
                        (c_ZZ = "" Or c_ZZ.Contains("Standard")) And _
                        (c_GG = "" Or c_GG.Contains("Standard")) Then

                        Exit For
                    End If


                    Dim tmpDimension2 As Dimension = common.Windows(intCount).Dimensions("Modify Stiles and Rails")

                    ' Otherwise the window is flagged when its 'Modify Stiles and Rails' dimension
                    ' is visible, its answer exists and is visible, and the answer was not given
                    ' by AnsweredBy.System.
                    If Not tmpDimension2 Is Nothing AndAlso tmpDimension2.Visible AndAlso Not tmpDimension2.CurrentAnswer Is Nothing AndAlso tmpDimension2.CurrentAnswer.Visible AndAlso _
                                            tmpDimension2.AnsweredBy <> AnsweredBy.System Then
                        bIsRailTooWide = True

                    End If

                    Exit For
                Next

            End If

        Next

        ' Added once as a manufacturer note rather than as a limitation.
        If bIsRailTooWide Then AddWindowLimitation_ManufacturerNote("Stile Width, Panel Width, Frame Width, Hardware Options, and/or Grid Patterns may have changed since original configuration due to changes with Specified Stile & Rail functionality.  Please review options prior to sending to Milenix.", common)


    End Sub ' CalculateLimitations_StileAndRail()

#End Region

End Class
