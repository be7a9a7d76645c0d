' Adds a Non-Standard Screen Size price modifier to each window whose answers match one of six
' screen rules, and logs a pricing history entry for every modifier it sets. For each window
' index, the method pairs that window's price-mod container, window info and grille info by the
' same index. It then runs six rule blocks in order: five for the Mahogany, Fir, Maple, Alder and
' Pine Wrap Screen answers, and one for Full Screen. Each block tries custom sizing 2, then 3,
' then 4, and takes the first tier whose checks all pass; a passing block looks up one pricing
' attribute for the unit type and writes it to the container. Custom-condition results are read
' through paired CF_ and CFNotSet_ fields on the window info, so a condition is computed only
' while its flag is set and the result stays on the window info afterwards.
Imports System
Imports System.Math
Imports System.Drawing
Imports WeltaRia.DataAccess.Interface

Partial Public Class GeneratedScript_Pricing : Inherits NonCS_Pricing
    ''' <summary>
    ''' Loops over windows 0 to iWindowCount - 1. m_lUnitPriceMods, lWinInfos and lGaInfos must each
    ''' hold at least iWindowCount items, and lWsInfos at least iWindowsetCount items, or the
    ''' indexed reads throw. With an iWindowCount of 0 the loop body never runs and no modifier or
    ''' history entry is written. Results go out through the containers' SetPriceModValue and
    ''' through AddPricingHistory; nothing is returned.
    ''' </summary>
    <ParadigmPlus.JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S57(ByVal iWindowCount As Integer, ByVal iMullCount As Integer,
                                         ByVal iWindowsetCount As System.Int32, ByVal oWrap As AVSAWrapping,
                                         ByVal wrapProps As WrapInfo_PB7,
                                         ByVal lWsInfos() As WindowSetInfo_PB7,
                                         ByVal lMullInfos() As MullInfo_PB7,
                                         ByVal lWinInfos() As WindowInfo_PB7,
                                         ByVal lGaInfos() As GrilleAppInfo_PB7,
                                         ByVal lGlassInfos()() As GlassInfo_PB7,
                                         ByVal lSlabInfos()() As SlabInfo_PB7,
                                         ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Holds the looked-up modifier. The calculated copy is assigned the same number before
        ' both are passed to AddPricingHistory, so in this method the two history arguments always
        ' agree.
        Dim dPriceModValue, dPriceModCalculatedValue As Single
        Dim oGrilleAppInfo As GrilleAppInfo_PB7
        ' Reassigned only inside a passing block. The unit type comes from the window's QV39
        ' answer, the sub type is always the empty string, and the attribute name is the same
        ' literal in all six blocks.
        Dim sUnitType, sUnitSubType, sPricingAttr As String
        ' Running result of the current rule chain. Each block restarts it from its first base
        ' test, and every later step in a tier runs only while it is still True. This is what
        ' keeps the CustomCondition calls from running once a tier has already failed.
        Dim bInSet As Boolean

        ' Set once per window from m_lUnitPriceMods. It is both the target of SetPriceModValue and
        ' the context wrapped into every CustomPricingConditionParam for that window.
        Dim oPriceModContainer As PriceModContainer
        Dim oWinInfo As WindowInfo_PB7
        ' Initialised to Nothing once, before the outer loop, and assigned only when the search
        ' below finds a window set that contains the current window.
        Dim oWindowSetInfo As WindowSetInfo_PB7 = Nothing


        ' One pass per window. The index i ties the window to its container, its window info and
        ' its grille info, and the same i, converted to Single, is the unit index written to the
        ' pricing history.
        For i As Integer = 0 To iWindowCount - 1
            ' Item(i) must exist for every window index. The containers are therefore expected in
            ' the same order as lWinInfos.
            oPriceModContainer = m_lUnitPriceMods.Item(i)
            oWinInfo = lWinInfos(i)
            ' Read by the same index as the window, so lGaInfos must be ordered like lWinInfos and
            ' be at least as long.
            oGrilleAppInfo = lGaInfos(i)

            ' Linear search over the window sets, testing each set's Windows collection with
            ' Contains on the window object. Exit For keeps the first match, so if a window
            ' appears in two sets, the lower index wins.
            For k As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(k).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(k)
                    Exit For
                End If
            Next

            ''2D75
            bInSet = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Mahogany Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' Sizing-2 tier of the Mahogany rule. The base test needs sizing 2, a nominal size
            ' other than Oversized, the Mahogany Wrap Screen answer and a visible screen question.
            ' Because AndAlso short-circuits, IsVisible is called only when the first three parts
            ' hold.
            If bInSet Then
                ' CFNotSet_ True means the condition has not yet been computed for this window.
                ' The call stores its result in CF_ and clears the flag, so any later read of this
                ' window info, here or elsewhere, takes the stored value. If the flag is already
                ' False on entry, CustomCondition is skipped and whatever CF_ holds is used.
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                ' The tier survives only when the condition is False, so a True
                ' IsOversizedAwnPricedAsPicture result ends it.
                bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
            End If
            ' Reached with bInSet True only when the previous condition was False, so
            ' IsOversizedCsPricedAsPicture is never computed for a window that already failed. The
            ' order of these three checks therefore decides which CustomCondition calls run for a
            ' window.
            If bInSet Then
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
            End If
            ' Third exclusion of the tier, IsSpecialRadius, computed and stored the same way. A
            ' True result fails the tier and sends control to the sizing-3 fallback.
            If bInSet Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bInSet = Not oWinInfo.CF_IsSpecialRadius
            End If
            ' Fallback to sizing 3 whenever tier 2 failed, for any reason. The three tiers need
            ' iCustomSizing of 2, 3 and 4, so at most one of them can pass. For example, sizing 2
            ' with IsSpecialRadius True fails tier 2, and tiers 3 and 4 then fail at their first
            ' comparison without calling any condition.
            If Not bInSet Then
                ''4D75
                bInSet = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Mahogany Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                ' Same three exclusions as tier 2. For a Mahogany window with sizing 3, these are
                ' the first condition evaluations made for it in this block.
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Sizing-4 tier, tried only when neither earlier tier passed. A window with any sizing
            ' other than 2, 3 or 4 fails all three tiers and gets no modifier from this block.
            If Not bInSet Then
                ''5D75
                bInSet = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Mahogany Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Runs when any tier passed. The lookup uses the fixed attribute name, the key "0",
            ' the window's unit-type answer, an empty sub type and the current price book. The
            ' result is written unchanged under Non-Standard Screen Size.
            If bInSet Then
                sUnitType = oWinInfo.QV39_Unit_UnitTypeAnswer
                sUnitSubType = ""
                sPricingAttr = "Non-Std Screen - Window 2017."
                ' No arithmetic is applied to the looked-up value; the calculated value recorded
                ' in history is the same number.
                dPriceModValue = DataAccess.LookupPricingAttr(sPricingAttr, "0", sUnitType, sUnitSubType, m_iPriceBookID)
                dPriceModCalculatedValue = dPriceModValue
                ' At most one of the six blocks can reach this call for a given window. Each block
                ' requires a different screen answer (Mahogany, Fir, Maple, Alder or Pine Wrap
                ' Screen, or Full Screen), so the blocks never overwrite each other's value in one
                ' pass.
                oPriceModContainer.SetPriceModValue("Non-Standard Screen Size", dPriceModValue)
                ' Logs the modifier with the window index as a Single, -1 in the other index
                ' slots, the = operator and a number that differs per block: 85861 here, rising by
                ' one per block to 85866 in the last.
                AddPricingHistory("Non-Standard Screen Size", dPriceModValue, CType(i, Single), -1, CType(-1, ParadigmPlus.SubUnitTypes), -1, "=", 85861, dPriceModCalculatedValue, False)
            End If

            ''2D75
            bInSet = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Fir Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' Fir Wrap Screen rule, identical to the Mahogany block except for the screen answer.
            ' A window that reached the exclusions of the previous block has the Mahogany answer,
            ' so it fails this base test before any condition is called.
            If bInSet Then
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
            End If
            If bInSet Then
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
            End If
            If bInSet Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bInSet = Not oWinInfo.CF_IsSpecialRadius
            End If
            ' Sizing-3 fallback for the Fir rule. A Fir window with sizing 3 fails the tier-2 base
            ' at its first comparison, so this tier decides it.
            If Not bInSet Then
                ''4D75
                bInSet = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Fir Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Example: sizing 4, a nominal size other than Oversized, Fir Wrap Screen, a visible
            ' screen question and all three conditions False. Tiers 2 and 3 fail on the sizing
            ' comparison, this tier passes, and the block below records 85862.
            If Not bInSet Then
                ''5D75
                bInSet = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Fir Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Same lookup and write as the Mahogany block. Only the history number, 85862,
            ' differs, so the price itself does not depend on which wood wrap matched.
            If bInSet Then
                sUnitType = oWinInfo.QV39_Unit_UnitTypeAnswer
                sUnitSubType = ""
                sPricingAttr = "Non-Std Screen - Window 2017."
                dPriceModValue = DataAccess.LookupPricingAttr(sPricingAttr, "0", sUnitType, sUnitSubType, m_iPriceBookID)
                dPriceModCalculatedValue = dPriceModValue
                oPriceModContainer.SetPriceModValue("Non-Standard Screen Size", dPriceModValue)
                AddPricingHistory("Non-Standard Screen Size", dPriceModValue, CType(i, Single), -1, CType(-1, ParadigmPlus.SubUnitTypes), -1, "=", 85862, dPriceModCalculatedValue, False)
            End If

            ''2D75
            bInSet = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Maple Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' Maple Wrap Screen rule with the same sizing 2, 3, 4 cascade and the same three
            ' exclusions. The conditions are checked in the same order as in the earlier blocks,
            ' so a True IsOversizedAwnPricedAsPicture again stops the other two from being
            ' computed.
            If bInSet Then
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
            End If
            If bInSet Then
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
            End If
            If bInSet Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bInSet = Not oWinInfo.CF_IsSpecialRadius
            End If
            ' Sizing-3 fallback for Maple. It is reached both by windows whose sizing is not 2 and
            ' by sizing-2 windows that failed an exclusion; the latter fail here on the sizing
            ' comparison.
            If Not bInSet Then
                ''4D75
                bInSet = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Maple Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Sizing-4 fallback for Maple. If this tier fails too, bInSet stays False and the
            ' apply step below is skipped for this block.
            If Not bInSet Then
                ''5D75
                bInSet = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Maple Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Apply step for the Maple rule, history number 85863; otherwise the same attribute,
            ' key and empty sub type as before.
            If bInSet Then
                sUnitType = oWinInfo.QV39_Unit_UnitTypeAnswer
                sUnitSubType = ""
                sPricingAttr = "Non-Std Screen - Window 2017."
                dPriceModValue = DataAccess.LookupPricingAttr(sPricingAttr, "0", sUnitType, sUnitSubType, m_iPriceBookID)
                dPriceModCalculatedValue = dPriceModValue
                oPriceModContainer.SetPriceModValue("Non-Standard Screen Size", dPriceModValue)
                AddPricingHistory("Non-Standard Screen Size", dPriceModValue, CType(i, Single), -1, CType(-1, ParadigmPlus.SubUnitTypes), -1, "=", 85863, dPriceModCalculatedValue, False)
            End If

            ''2D75
            bInSet = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Alder Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' Alder Wrap Screen rule. Only the screen literal differs from the previous blocks, so
            ' the Oversized check and the screen visibility test gate it exactly as before.
            If bInSet Then
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
            End If
            If bInSet Then
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
            End If
            If bInSet Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bInSet = Not oWinInfo.CF_IsSpecialRadius
            End If
            ' Sizing-3 fallback for Alder, using the same cached exclusion fields on the window
            ' info.
            If Not bInSet Then
                ''4D75
                bInSet = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Alder Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Sizing-4 fallback for Alder. A hidden screen question fails every tier of this
            ' block, whatever the screen answer holds.
            If Not bInSet Then
                ''5D75
                bInSet = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Alder Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Apply step for the Alder rule, history number 85864.
            If bInSet Then
                sUnitType = oWinInfo.QV39_Unit_UnitTypeAnswer
                sUnitSubType = ""
                sPricingAttr = "Non-Std Screen - Window 2017."
                dPriceModValue = DataAccess.LookupPricingAttr(sPricingAttr, "0", sUnitType, sUnitSubType, m_iPriceBookID)
                dPriceModCalculatedValue = dPriceModValue
                oPriceModContainer.SetPriceModValue("Non-Standard Screen Size", dPriceModValue)
                AddPricingHistory("Non-Standard Screen Size", dPriceModValue, CType(i, Single), -1, CType(-1, ParadigmPlus.SubUnitTypes), -1, "=", 85864, dPriceModCalculatedValue, False)
            End If

            ''2D75
            bInSet = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pine Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' Pine Wrap Screen rule, the last of the five wood wrap blocks, with the same tier
            ' structure and exclusions.
            If bInSet Then
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
            End If
            If bInSet Then
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
            End If
            If bInSet Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bInSet = Not oWinInfo.CF_IsSpecialRadius
            End If
            ' Sizing-3 fallback for Pine.
            If Not bInSet Then
                ''4D75
                bInSet = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pine Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Sizing-4 fallback for Pine; after it, bInSet alone decides whether the modifier is
            ' written.
            If Not bInSet Then
                ''5D75
                bInSet = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pine Wrap Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedAwnPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bInSet = Not oWinInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSpecialRadius
                End If
            End If
            ' Apply step for the Pine rule, history number 85865.
            If bInSet Then
                sUnitType = oWinInfo.QV39_Unit_UnitTypeAnswer
                sUnitSubType = ""
                sPricingAttr = "Non-Std Screen - Window 2017."
                dPriceModValue = DataAccess.LookupPricingAttr(sPricingAttr, "0", sUnitType, sUnitSubType, m_iPriceBookID)
                dPriceModCalculatedValue = dPriceModValue
                oPriceModContainer.SetPriceModValue("Non-Standard Screen Size", dPriceModValue)
                AddPricingHistory("Non-Standard Screen Size", dPriceModValue, CType(i, Single), -1, CType(-1, ParadigmPlus.SubUnitTypes), -1, "=", 85865, dPriceModCalculatedValue, False)
            End If

            ''2D75
            bInSet = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.DV75_SashSplitAnswer <> "Custom" AndAlso IsVisible(oWinInfo.D75_SashSplit)
            ' The Full Screen rule is built differently. Its sizing-2 base test needs a sash split
            ' other than Custom with the sash split question visible, and each step that follows
            ' adds one more requirement, all of which must hold.
            If bInSet Then
                ' Also excludes the Cottage 2/5 - 3/50.6 split. The visibility test is repeated,
                ' so a hidden sash split question fails at either step.
                bInSet = oWinInfo.DV75_SashSplitAnswer <> "Cottage 2/5 - 3/50.6" AndAlso IsVisible(oWinInfo.D75_SashSplit)
            End If
            If bInSet Then
                ' First of three model exclusions. Each pairs its comparison with IsVisible of the
                ' model question, so a window whose model question is not visible fails here even
                ' when its model is none of the excluded names.
                bInSet = oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            End If
            If bInSet Then
                bInSet = oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            End If
            If bInSet Then
                bInSet = oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            End If
            If bInSet Then
                ' The nominal size check is the only step in this chain with no visibility test.
                bInSet = oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            End If
            If bInSet Then
                ' The screen requirement comes late in this chain, so the sash-split and model
                ' checks run for every sizing-2 window, whatever its screen answer.
                bInSet = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            End If
            ' From here the exclusions are IsVinyl, IsExteriorDoor and IsSlidingDoor, stored on
            ' the window like the others. Each is computed only when every earlier step passed,
            ' and a True result ends the tier.
            If bInSet Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bInSet = Not oWinInfo.CF_IsVinyl
            End If
            If bInSet Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bInSet = Not oWinInfo.CF_IsExteriorDoor
            End If
            If bInSet Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bInSet = Not oWinInfo.CF_IsSlidingDoor
            End If
            ' Sizing-3 tier: the same nine steps with only the sizing value changed, tried only
            ' when the sizing-2 tier left bInSet False.
            If Not bInSet Then
                ''4D75
                bInSet = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV75_SashSplitAnswer <> "Custom" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                If bInSet Then
                    bInSet = oWinInfo.DV75_SashSplitAnswer <> "Cottage 2/5 - 3/50.6" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                End If
                If bInSet Then
                    bInSet = oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                End If
                If bInSet Then
                    bInSet = oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                End If
                If bInSet Then
                    bInSet = oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                End If
                If bInSet Then
                    bInSet = oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                End If
                If bInSet Then
                    bInSet = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bInSet = Not oWinInfo.CF_IsVinyl
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bInSet = Not oWinInfo.CF_IsExteriorDoor
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Example: sizing 4 with sash split Custom. Tiers 2 and 3 fail on the sizing
            ' comparison, this base test fails on the split, bInSet stays False, and the window
            ' gets no Full Screen modifier.
            If Not bInSet Then
                ''5D75
                bInSet = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV75_SashSplitAnswer <> "Custom" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                If bInSet Then
                    bInSet = oWinInfo.DV75_SashSplitAnswer <> "Cottage 2/5 - 3/50.6" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                End If
                If bInSet Then
                    bInSet = oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                End If
                If bInSet Then
                    bInSet = oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                End If
                If bInSet Then
                    bInSet = oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                End If
                If bInSet Then
                    bInSet = oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                End If
                If bInSet Then
                    bInSet = oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bInSet = Not oWinInfo.CF_IsVinyl
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bInSet = Not oWinInfo.CF_IsExteriorDoor
                End If
                If bInSet Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bInSet = Not oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Apply step for the Full Screen rule, with the same attribute and key as the wood
            ' wrap blocks and history number 85866.
            If bInSet Then
                sUnitType = oWinInfo.QV39_Unit_UnitTypeAnswer
                sUnitSubType = ""
                sPricingAttr = "Non-Std Screen - Window 2017."
                dPriceModValue = DataAccess.LookupPricingAttr(sPricingAttr, "0", sUnitType, sUnitSubType, m_iPriceBookID)
                dPriceModCalculatedValue = dPriceModValue
                oPriceModContainer.SetPriceModValue("Non-Standard Screen Size", dPriceModValue)
                ' Last possible write for this window. For the next window, bInSet is reassigned
                ' by its first base test, so no rule result carries from one window to the next
                ' through it.
                AddPricingHistory("Non-Standard Screen Size", dPriceModValue, CType(i, Single), -1, CType(-1, ParadigmPlus.SubUnitTypes), -1, "=", 85866, dPriceModCalculatedValue, False)
            End If

        Next i
    End Sub
End Class
