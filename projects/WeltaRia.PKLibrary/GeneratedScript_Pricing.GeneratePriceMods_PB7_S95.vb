' Prices the door hardware for each window of a unit under the PG 7.95 rules. It walks the windows
' by index and pairs each with the price-mod container, window info and grille info at the same
' position, then finds the window set that holds the window. Three independent rule groups then
' test the window's hardware and handle answers and a chain of custom conditions. Each custom
' condition is fetched through CustomCondition only when first needed and is cached on the window
' info behind its CFNotSet flag, so later rules for the same window reuse the answer. A rule that
' matches looks up a price by description and attributes, writes it into the container's Hardware
' modifier and logs the step through AddPricingHistory.
Imports System.Math
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.CADTools
Imports WeltaRia.PKLibrary.ParadigmPLUSConstantsLibrary
Imports VB = Microsoft.VisualBasic

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Works in place and returns nothing: it changes the Hardware modifier of each container in
    ''' m_lUnitPriceMods and the cached condition fields of each window info. It reads index 0 to
    ''' iWindowCount - 1 of m_lUnitPriceMods, lWinInfos and lGaInfos, and index 0 to iWindowsetCount
    ''' - 1 of lWsInfos, so those collections must hold at least that many entries in matching
    ''' order.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB7_S95(iWindowCount As Integer, _
                                                                      iMullCount As Integer, _
                                                                      iWindowsetCount As Integer, _
                                                                      oWrap As AVSAWrapping, _
                                                                      wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, _
                                                                      lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, _
                                                                      lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, _
                                                                      lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, _
                                                                      lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, _
                                                                      lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, _
                                                                      lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, _
                                                                      lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)

        ' Holds the container of the current window; SetPriceModValue writes into it directly and
        ' nothing is copied back afterwards.
        Dim pmci As PriceModContainer
        Dim wInfo As WindowInfo_PB7
        Dim gaInfo As GrilleAppInfo_PB7
        ' Starts as Nothing and is not cleared between windows. If no window set contains a
        ' window, it keeps the set found for the previous window, or stays Nothing on the first
        ' one.
        Dim wsInfo As WindowSetInfo_PB7 = Nothing
        ' Carries the running verdict of one rule. Each alternative of a rule overwrites it, and
        ' the rule prices only if it ends True.
        Dim bShouldDoIt As Boolean
        ' Single-precision result of the latest price lookup. In the additive rules it becomes the
        ' running Hardware total.
        Dim dLookup As Single

        'Any new pricing should be added at the bottom if this function in order to preserve the order that the
        'price mods appear.

        'Handle the unit specific price mods (conditional upon qualifiers) THAT WILL NOT CHANGE
        For iUnitPriceModIndex As Integer = 0 To iWindowCount - 1
            ' Uses the same index as lWinInfos, so m_lUnitPriceMods must list the containers in
            ' window order.
            pmci = m_lUnitPriceMods(iUnitPriceModIndex)
            wInfo = lWinInfos(iUnitPriceModIndex)
            gaInfo = lGaInfos(iUnitPriceModIndex)
            'Find the WindowSetInfo that applies to this window.
            For iWSCount As Integer = 0 To iWindowsetCount - 1
                'Loop until we find the window set this belongs to
                If lWsInfos(iWSCount).windowSet.Windows.Contains(wInfo.oWindow) Then
                    wsInfo = lWsInfos(iWSCount)
                    Exit For
                End If
            Next

            ' These locals are declared inside the loop but are always assigned before each
            ' lookup, so nothing carries over from one window to the next.
            Dim sAttribute1 As String
            Dim sAttribute2 As String
            Dim sDesc As String
            Dim dTempLookupAttr As Single

            'Door-Hardware Dallas PG 7.95
            bShouldDoIt = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
            bShouldDoIt = bShouldDoIt AndAlso wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas" AndAlso IsVisible(wInfo.Q113_HardwareAccessories_DoorHandleType)
            If bShouldDoIt Then
                ' Lazy cache: the flag is True until the condition has been asked once. Clearing
                ' it right after storing CF_IsExteriorDoor means every later rule for this window
                ' reads the stored value and does not call CustomCondition again.
                If wInfo.CFNotSet_IsExteriorDoor Then
                    wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Each condition below runs only while the verdict is still True. A failing check
                ' therefore leaves the later conditions unasked, and their CFNotSet flags stay
                ' set.
                bShouldDoIt = wInfo.CF_IsExteriorDoor
            End If
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsFrenchHinged Then
                    wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' Unlike the checks that follow, French hinging is required to be True rather than
                ' excluded.
                bShouldDoIt = wInfo.CF_IsFrenchHinged
            End If
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsLooseFrame Then
                    wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseFrame = False
                End If
                ' A loose frame excludes the window, so the stored value is negated.
                bShouldDoIt = Not wInfo.CF_IsLooseFrame
            End If
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsLooseSill Then
                    wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseSill = False
                End If
                ' A loose sill also excludes the window.
                bShouldDoIt = Not wInfo.CF_IsLooseSill
            End If
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsVinyl = False
                End If
                ' Vinyl windows are excluded as well. After this check a True verdict means all
                ' five conditions agreed: exterior door, French hinged, not loose frame, not loose
                ' sill and not vinyl.
                bShouldDoIt = Not wInfo.CF_IsVinyl
            End If
            ' The next alternative is tried only when the previous one failed. A True verdict
            ' skips every remaining alternative, so at most one alternative decides the rule.
            If Not bShouldDoIt Then
                bShouldDoIt = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
                ' In this alternative and the next one, the Dallas handle answer is compared
                ' without testing whether the handle question is visible.
                bShouldDoIt = bShouldDoIt AndAlso wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas"
                If bShouldDoIt Then
                    ' If an earlier alternative already reached this check, the flag is cleared
                    ' and the cached value is reused. Asking the condition again here would cost a
                    ' second CustomCondition call for the same answer.
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bShouldDoIt = wInfo.CF_IsExteriorDoor
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsFrenchHinged Then
                        wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bShouldDoIt = wInfo.CF_IsFrenchHinged
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseFrame
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseSill Then
                        wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSill = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseSill
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsVinyl
                End If
            End If
            ' Third Dallas alternative, for the flush-bolt variant of the multi-point lock. It
            ' uses the same five-condition chain.
            If Not bShouldDoIt Then
                bShouldDoIt = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
                bShouldDoIt = bShouldDoIt AndAlso wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas"
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bShouldDoIt = wInfo.CF_IsExteriorDoor
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsFrenchHinged Then
                        wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bShouldDoIt = wInfo.CF_IsFrenchHinged
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseFrame
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseSill Then
                        wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSill = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseSill
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsVinyl
                End If
            End If
            ' Reached with True when any one of the three Dallas alternatives matched.
            If bShouldDoIt Then

                ' The Dallas price depends on two attributes: the hardware colour answer and the
                ' hardware answer itself.
                sAttribute1 = wInfo.QV107_HardwareAccessories_HardwareColorAnswer
                sAttribute2 = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                sDesc = "Hardware - Swing Door 5-pt Multi-Pt Dallas 2017"

                ' The description string selects the pricing row. "0" and m_iPriceBookID are
                ' passed unchanged, so a change to the price book changes which value is returned.
                dLookup = DataAccess.LookupPricingAttr(sDesc, "0", _
                                                                            sAttribute1, sAttribute2, _
                                                                            m_iPriceBookID)
                dTempLookupAttr = dLookup
                ' Overwrites Hardware instead of adding to it, so any value the container already
                ' held for Hardware is replaced. A later rule in this method that adds starts from
                ' this figure.
                pmci.SetPriceModValue("Hardware", dLookup)
                ' Logs the stored value with the "=" operator and the raw lookup. Here both
                ' numbers are the same because nothing was added.
                AddPricingHistory("Hardware", dLookup, iUnitPriceModIndex, -1, CType(-1, SubUnitTypes), -1, "=", 86062, dTempLookupAttr, False)
            End If

            'Door-Hardware Guts Only PG 7.95
            bShouldDoIt = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
            bShouldDoIt = bShouldDoIt AndAlso wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(wInfo.Q113_HardwareAccessories_DoorHandleType)
            If bShouldDoIt Then
                ' For a window that already went through the Dallas rule, this usually finds the
                ' flag cleared and reuses the cached answer.
                If wInfo.CFNotSet_IsExteriorDoor Then
                    wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsExteriorDoor = False
                End If
                bShouldDoIt = wInfo.CF_IsExteriorDoor
            End If
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsFrenchHinged Then
                    wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' The French-hinged requirement is the same as in the Dallas group.
                bShouldDoIt = wInfo.CF_IsFrenchHinged
            End If
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsLooseFrame Then
                    wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseFrame = False
                End If
                bShouldDoIt = Not wInfo.CF_IsLooseFrame
            End If
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsLooseSill Then
                    wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseSill = False
                End If
                bShouldDoIt = Not wInfo.CF_IsLooseSill
            End If
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bShouldDoIt = Not wInfo.CF_IsVinyl
            End If
            ' Second guts-only alternative (dummy set). Unlike its Dallas counterpart, it still
            ' checks that the handle question is visible.
            If Not bShouldDoIt Then
                bShouldDoIt = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
                bShouldDoIt = bShouldDoIt AndAlso wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(wInfo.Q113_HardwareAccessories_DoorHandleType)
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    ' The same exterior-door requirement heads every alternative, so the cached
                    ' value makes repeat checks cheap.
                    bShouldDoIt = wInfo.CF_IsExteriorDoor
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsFrenchHinged Then
                        wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bShouldDoIt = wInfo.CF_IsFrenchHinged
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseFrame
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseSill Then
                        wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSill = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseSill
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsVinyl
                End If
            End If
            ' Third alternative with the plain guts-only handle: the flush-bolt lock.
            If Not bShouldDoIt Then
                bShouldDoIt = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
                bShouldDoIt = bShouldDoIt AndAlso wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(wInfo.Q113_HardwareAccessories_DoorHandleType)
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bShouldDoIt = wInfo.CF_IsExteriorDoor
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsFrenchHinged Then
                        wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bShouldDoIt = wInfo.CF_IsFrenchHinged
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseFrame
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseSill Then
                        wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSill = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseSill
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsVinyl
                End If
            End If
            ' The remaining three alternatives repeat the three lock types with the "No Prep -
            ' Stat. Appearance" handle answer. The comparison is exact, so this answer does not
            ' match the shorter "No Handle - Guts Only" text.
            If Not bShouldDoIt Then
                bShouldDoIt = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
                bShouldDoIt = bShouldDoIt AndAlso wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(wInfo.Q113_HardwareAccessories_DoorHandleType)
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bShouldDoIt = wInfo.CF_IsExteriorDoor
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsFrenchHinged Then
                        wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bShouldDoIt = wInfo.CF_IsFrenchHinged
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' The exclusions for loose frame, loose sill and vinyl are unchanged from the
                    ' other alternatives.
                    bShouldDoIt = Not wInfo.CF_IsLooseFrame
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseSill Then
                        wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSill = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseSill
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsVinyl
                End If
            End If
            ' Dummy-set lock with the no-prep handle.
            If Not bShouldDoIt Then
                bShouldDoIt = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
                bShouldDoIt = bShouldDoIt AndAlso wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(wInfo.Q113_HardwareAccessories_DoorHandleType)
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bShouldDoIt = wInfo.CF_IsExteriorDoor
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsFrenchHinged Then
                        wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bShouldDoIt = wInfo.CF_IsFrenchHinged
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseFrame
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseSill Then
                        wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSill = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseSill
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsVinyl
                End If
            End If
            ' Last alternative: flush-bolt lock with the no-prep handle. If this fails too, the
            ' guts-only rule does not price the window.
            If Not bShouldDoIt Then
                bShouldDoIt = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
                bShouldDoIt = bShouldDoIt AndAlso wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(wInfo.Q113_HardwareAccessories_DoorHandleType)
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bShouldDoIt = wInfo.CF_IsExteriorDoor
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsFrenchHinged Then
                        wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bShouldDoIt = wInfo.CF_IsFrenchHinged
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseFrame Then
                        wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseFrame
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsLooseSill Then
                        wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSill = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsLooseSill
                End If
                If bShouldDoIt Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bShouldDoIt = Not wInfo.CF_IsVinyl
                End If
            End If
            ' True only if one of the six guts-only alternatives matched.
            If bShouldDoIt Then

                ' The guts-only price depends on the hardware answer alone. The second attribute
                ' is passed as an empty string.
                sAttribute1 = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                sAttribute2 = String.Empty
                sDesc = "Hardware - Swing Door 5-pt Multi-Pt Guts Only 2017"

                dLookup = DataAccess.LookupPricingAttr(sDesc, "0", _
                                                                            sAttribute1, sAttribute2, _
                                                                            m_iPriceBookID)
                ' Keeps the raw lookup before it is added into the total, so the history can show
                ' both figures.
                dTempLookupAttr = dLookup

                ' Adds to the existing Hardware value. For example, if Hardware already holds 40
                ' and the lookup returns 25, the stored value and the logged total become 65, and
                ' dTempLookupAttr still records 25.
                dLookup = dLookup + pmci.GetPriceModValue("Hardware")
                pmci.SetPriceModValue("Hardware", dLookup)
                ' Logs with "+" because the stored figure is a sum, not the raw lookup alone.
                AddPricingHistory("Hardware", dLookup, iUnitPriceModIndex, -1, CType(-1, SubUnitTypes), -1, "+", 86063, dTempLookupAttr, False)
            End If

            'Door-Hardware No Lock w/ 2 Point Flush Bolt PG 7.95
            bShouldDoIt = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "No Lock - Bore Options w/ 2 Point Flush Bolt" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsExteriorDoor Then
                    wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsExteriorDoor = False
                End If
                bShouldDoIt = wInfo.CF_IsExteriorDoor
            End If
            ' This rule has a shorter chain than the multi-point rules: French hinging and vinyl
            ' are not tested, only exterior door, loose frame and loose sill.
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsLooseFrame Then
                    wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseFrame = False
                End If
                bShouldDoIt = Not wInfo.CF_IsLooseFrame
            End If
            ' A loose sill excludes the window here as well.
            If bShouldDoIt Then
                If wInfo.CFNotSet_IsLooseSill Then
                    wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmci, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseSill = False
                End If
                bShouldDoIt = Not wInfo.CF_IsLooseSill
            End If
            ' With a single alternative, the verdict comes straight from this chain.
            If bShouldDoIt Then

                ' Priced on the hardware answer alone, like the guts-only rule.
                sAttribute1 = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                sAttribute2 = String.Empty
                sDesc = "Hardware - Swing Door No Lock with 2-Pt FB 2017"

                dLookup = DataAccess.LookupPricingAttr(sDesc, "0", _
                                                                            sAttribute1, sAttribute2, _
                                                                            m_iPriceBookID)
                dTempLookupAttr = dLookup

                ' Adds onto whatever Hardware held before this method ran, because the Dallas and
                ' guts-only rules cannot have written to this window.
                dLookup = dLookup + pmci.GetPriceModValue("Hardware")
                pmci.SetPriceModValue("Hardware", dLookup)
                ' Logs the summed value with "+", keeping the raw lookup in dTempLookupAttr for
                ' the history entry.
                AddPricingHistory("Hardware", dLookup, iUnitPriceModIndex, -1, CType(-1, SubUnitTypes), -1, "+", 86064, dTempLookupAttr, False)
            End If

        Next

    End Sub
End Class
