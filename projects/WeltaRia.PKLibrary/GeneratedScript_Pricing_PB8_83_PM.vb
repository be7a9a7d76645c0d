' Walks every priced window and applies a negative "Stationary Hardware" price modifier to each
' window that passes one of fourteen combinations of product conditions, then logs the change. For
' each window index the method takes the matching entry from m_lUnitPriceMods, the window's info
' record and its grille record, and finds the window set whose Windows list holds the window.
' Product conditions come from CustomCondition and are cached on the window record through paired
' CFNotSet_/CF_ fields, so a condition used by several combinations is asked once per window in
' this pass. The deduction comes from CustomValue, is negated, stored on the window's
' PriceModContainer and recorded with AddPricingHistory.
Imports WeltaRia.AVSAWrapping
Imports WeltaRia.PKLibrary.NonCS_Pricing

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Takes the window, mull and window-set counts plus parallel info arrays. lWinInfos, lGaInfos
    ''' and m_lUnitPriceMods are all read at the same window index, so each must hold at least
    ''' iWindowCount entries or the indexing throws. Nothing is returned: the only effects are the
    ''' price modifier set on PriceMod, the pricing history entry and the cached condition answers
    ''' written to WinInfo.
    ''' </summary>
    <WeltaRia.JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S77(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Holds the outcome of the current chain of conditions. Within a chain the steps are
        ' joined by AND, and the chains are joined by OR. Once result turns True, every later
        ' chain is skipped and the deduction at the end applies.
        Dim result As Boolean
        ' Receives a copy of the final signed amount so the history call can be given it as a
        ' separate argument.
        Dim tmpFixedPriceMod As System.Single
        ' Holds the CustomValue result, first as returned and then with its sign flipped.
        Dim tmpVar As System.Single
        Dim GrilleInfo As GrilleAppInfo_PB8
        Dim PriceMod As PriceModContainer
        Dim WinInfo As WindowInfo_PB8
        ' Declared outside the window loop and not reset inside it, so when the lookup below finds
        ' no set, it keeps the value it held before.
        Dim WsInfo As WindowSetInfo_PB8 = Nothing
        Dim indx As Integer
        ' When iWindowCount is zero or less the body never runs and no modifier is touched.
        For indx = 0 To iWindowCount - 1

            ' The cast expects each entry of m_lUnitPriceMods to be a PriceModContainer; any other
            ' type makes CType throw InvalidCastException. This same PriceMod is passed to every
            ' condition and value query below, so those queries work on this window's modifier.
            PriceMod = CType(m_lUnitPriceMods(indx), PriceModContainer)

            ' WinInfo is where the condition cache is written; every CF_ and CFNotSet_ assignment
            ' below goes through this variable.
            WinInfo = lWinInfos(indx)

            GrilleInfo = lGaInfos(indx)

            Dim win As Integer

            ' Linear scan over the window sets using ArrayList.Contains, which compares items with
            ' Equals. The first set whose Windows list holds this window is taken, and Exit For
            ' ends the scan there.
            For win = 0 To iWindowsetCount - 1
                If (CType(lWsInfos(win).windowSet.Windows, System.Collections.ArrayList).Contains(WinInfo.oWindow)) Then
                    WsInfo = lWsInfos(win)
                    Exit For
                End If
            Next

            ' Caching pattern used for every condition in this method. A set CFNotSet_ flag means
            ' the answer is not known yet. On first use, CustomCondition is called with this
            ' window's PriceMod and the current price book, the answer is stored in the CF_ field
            ' and the flag is cleared. Later steps read the stored answer, so a condition shared
            ' by several chains, such as IsForgent, costs one call.
            If (WinInfo.CFNotSet_IsCasement) Then
                WinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                WinInfo.CFNotSet_IsCasement = False
            End If
            ' Chain 1 needs IsCasement True; IsForgent, IsOctagon, IsOversizedCsPricedAsPicture
            ' and IsStandardVinylSegHead all False; IsSubUnitIncludedFrame True; and IsVistaLuxe
            ' False. Each step runs only while result is still True, so the first failing test
            ' stops further CustomCondition calls for this chain. IsCasement is asked for every
            ' window, which later chains rely on.
            result = WinInfo.CF_IsCasement
            If (result) Then
                If (WinInfo.CFNotSet_IsForgent) Then
                    WinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsForgent = False
                End If
                ' A negated step: a True answer from the condition makes the chain fail.
                result = Not WinInfo.CF_IsForgent
            End If
            If (result) Then
                If (WinInfo.CFNotSet_IsOctagon) Then
                    WinInfo.CF_IsOctagon = CustomCondition("IsOctagon", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsOctagon = False
                End If
                result = Not WinInfo.CF_IsOctagon
            End If
            ' Reached only when IsCasement is True and IsForgent and IsOctagon are both False.
            If (result) Then
                If (WinInfo.CFNotSet_IsOversizedCsPricedAsPicture) Then
                    WinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                result = Not WinInfo.CF_IsOversizedCsPricedAsPicture
            End If
            If (result) Then
                If (WinInfo.CFNotSet_IsStandardVinylSegHead) Then
                    WinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                result = Not WinInfo.CF_IsStandardVinylSegHead
            End If
            If (result) Then
                If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                    WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                ' Unlike the steps around it this one is not negated: the chain needs the sub-unit
                ' frame condition to hold.
                result = WinInfo.CF_IsSubUnitIncludedFrame
            End If
            If (result) Then
                If (WinInfo.CFNotSet_IsVistaLuxe) Then
                    WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsVistaLuxe = False
                End If
                result = Not WinInfo.CF_IsVistaLuxe
            End If
            ' Chain 2 is reached only when chain 1 failed. It needs IsAwning True, IsForgent
            ' False, IsSubUnitIncludedFrame True and IsVistaLuxe False. Answers chain 1 already
            ' fetched come from the cache. For example, if chain 1 stopped because
            ' IsSubUnitIncludedFrame was False, an awning fails this chain at that step without a
            ' new call.
            If (Not result) Then
                If (WinInfo.CFNotSet_IsAwning) Then
                    WinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsAwning = False
                End If
                ' result is overwritten rather than combined, because it is always False when
                ' control enters this block.
                result = WinInfo.CF_IsAwning
                If (result) Then
                    If (WinInfo.CFNotSet_IsForgent) Then
                        WinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsForgent = False
                    End If
                    result = Not WinInfo.CF_IsForgent
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            ' Chain 3 runs the same tests as chain 2 but starts from IsCasementBay instead of
            ' IsAwning.
            If (Not result) Then
                If (WinInfo.CFNotSet_IsCasementBay) Then
                    WinInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsCasementBay = False
                End If
                ' No earlier chain asks IsCasementBay, so the first call for it happens here.
                result = WinInfo.CF_IsCasementBay
                If (result) Then
                    If (WinInfo.CFNotSet_IsForgent) Then
                        WinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsForgent = False
                    End If
                    result = Not WinInfo.CF_IsForgent
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            ' Chain 4 follows chain 3 with IsCasementBow as the product test; this is also the
            ' first place that condition is asked.
            If (Not result) Then
                If (WinInfo.CFNotSet_IsCasementBow) Then
                    WinInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsCasementBow = False
                End If
                result = WinInfo.CF_IsCasementBow
                If (result) Then
                    If (WinInfo.CFNotSet_IsForgent) Then
                        WinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsForgent = False
                    End If
                    result = Not WinInfo.CF_IsForgent
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            ' Chain 5 checks IsForgent first and needs it False. It then needs IsInswingCasement
            ' True, IsOversized False, IsSubUnitIncludedFrame True and IsVistaLuxe False. When an
            ' earlier chain has already read IsForgent, this first step makes no call.
            If (Not result) Then
                If (WinInfo.CFNotSet_IsForgent) Then
                    WinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsForgent = False
                End If
                result = Not WinInfo.CF_IsForgent
                If (result) Then
                    ' IsInswingCasement is asked only when IsForgent is False.
                    If (WinInfo.CFNotSet_IsInswingCasement) Then
                        WinInfo.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsInswingCasement = False
                    End If
                    result = WinInfo.CF_IsInswingCasement
                End If
                If (result) Then
                    ' IsOversized is fetched here at the earliest. Chains 6, 7 and 11 to 14 then
                    ' reuse the cached answer.
                    If (WinInfo.CFNotSet_IsOversized) Then
                        WinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsOversized = False
                    End If
                    result = Not WinInfo.CF_IsOversized
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            ' Chain 6 follows chain 5 with IsInswingFrenchCasement as the product test.
            If (Not result) Then
                If (WinInfo.CFNotSet_IsForgent) Then
                    WinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsForgent = False
                End If
                result = Not WinInfo.CF_IsForgent
                If (result) Then
                    If (WinInfo.CFNotSet_IsInswingFrenchCasement) Then
                        WinInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    result = WinInfo.CF_IsInswingFrenchCasement
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsOversized) Then
                        WinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsOversized = False
                    End If
                    result = Not WinInfo.CF_IsOversized
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            ' Chain 7 follows chain 5 with IsFrenchCasement as the product test.
            If (Not result) Then
                If (WinInfo.CFNotSet_IsForgent) Then
                    WinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                    WinInfo.CFNotSet_IsForgent = False
                End If
                result = Not WinInfo.CF_IsForgent
                If (result) Then
                    If (WinInfo.CFNotSet_IsFrenchCasement) Then
                        WinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    result = WinInfo.CF_IsFrenchCasement
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsOversized) Then
                        WinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsOversized = False
                    End If
                    result = Not WinInfo.CF_IsOversized
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            ' Chain 8 starts from a question answer rather than a custom condition: the unit model
            ' answer must equal "Replacement" and the question must be visible. AndAlso skips
            ' IsVisible when the text does not match. The = comparison follows the project's
            ' Option Compare setting, which is Binary and case-sensitive by default.
            If (Not result) Then
                result = WinInfo.QV35_Unit_ModelAnswer = "Replacement" AndAlso IsVisible(WinInfo.Q35_Unit_Model)
                If (result) Then
                    ' This always reads the cache, because chain 1 asks IsCasement for every
                    ' window. For example, a replacement casement for which IsOctagon is True
                    ' fails chain 1 but can pass here, since this chain leaves out the octagon,
                    ' oversized-picture and segment-head tests.
                    If (WinInfo.CFNotSet_IsCasement) Then
                        WinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsCasement = False
                    End If
                    result = WinInfo.CF_IsCasement
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsForgent) Then
                        WinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsForgent = False
                    End If
                    result = Not WinInfo.CF_IsForgent
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            ' Chain 9 needs the replacement model, then IsAwning True, IsForgent False,
            ' IsSubUnitIncludedFrame True and IsVistaLuxe False. IsAwning is already cached,
            ' because chain 2 asks it first whenever chain 1 fails.
            If (Not result) Then
                result = WinInfo.QV35_Unit_ModelAnswer = "Replacement" AndAlso IsVisible(WinInfo.Q35_Unit_Model)
                If (result) Then
                    If (WinInfo.CFNotSet_IsAwning) Then
                        WinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsAwning = False
                    End If
                    result = WinInfo.CF_IsAwning
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsForgent) Then
                        WinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsForgent = False
                    End If
                    result = Not WinInfo.CF_IsForgent
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
            End If
            ' Chain 10 is the only chain without the sub-unit frame and VistaLuxe tests. It needs
            ' the hinging answer "S" with its question visible, then Is4500 and IsTiltTurn both
            ' True.
            If (Not result) Then
                result = WinInfo.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(WinInfo.Q20_Unit_Hinging)
                If (result) Then
                    ' Is4500 and IsTiltTurn are asked nowhere else in this method, and only when
                    ' the hinging answer matched.
                    If (WinInfo.CFNotSet_Is4500) Then
                        WinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_Is4500 = False
                    End If
                    result = WinInfo.CF_Is4500
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsTiltTurn) Then
                        WinInfo.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsTiltTurn = False
                    End If
                    result = WinInfo.CF_IsTiltTurn
                End If
            End If
            ' Chains 11 to 14 share one shape and differ only in the nominal size answer they
            ' accept. The size text must match exactly and its question must be visible. The chain
            ' then needs IsAwning True, IsOversized False, IsSubUnitIncludedFrame True, IsVinyl
            ' False, IsVistaLuxe False and IsVivante True. A size answer that differs in any
            ' character, such as an extra space, fails all four chains.
            If (Not result) Then
                result = WinInfo.QV17_Unit_NominalSizeAnswer = "2-6x4-0" AndAlso IsVisible(WinInfo.Q17_Unit_NominalSize)
                If (result) Then
                    If (WinInfo.CFNotSet_IsAwning) Then
                        WinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsAwning = False
                    End If
                    result = WinInfo.CF_IsAwning
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsOversized) Then
                        WinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsOversized = False
                    End If
                    result = Not WinInfo.CF_IsOversized
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    ' IsVinyl appears only in the size chains, so the first size chain that gets
                    ' this far makes the only call for it.
                    If (WinInfo.CFNotSet_IsVinyl) Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    result = Not WinInfo.CF_IsVinyl
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
                ' IsVivante is the last step and, unlike IsVinyl and IsVistaLuxe before it, must
                ' be True.
                If (result) Then
                    If (WinInfo.CFNotSet_IsVivante) Then
                        WinInfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVivante = False
                    End If
                    result = WinInfo.CF_IsVivante
                End If
            End If
            ' Same tests as the previous chain, for the next accepted nominal size.
            If (Not result) Then
                result = WinInfo.QV17_Unit_NominalSizeAnswer = "3-0x4-0" AndAlso IsVisible(WinInfo.Q17_Unit_NominalSize)
                If (result) Then
                    If (WinInfo.CFNotSet_IsAwning) Then
                        WinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsAwning = False
                    End If
                    result = WinInfo.CF_IsAwning
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsOversized) Then
                        WinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsOversized = False
                    End If
                    result = Not WinInfo.CF_IsOversized
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVinyl) Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    result = Not WinInfo.CF_IsVinyl
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVivante) Then
                        WinInfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVivante = False
                    End If
                    result = WinInfo.CF_IsVivante
                End If
            End If
            ' Same tests again, for another accepted nominal size.
            If (Not result) Then
                result = WinInfo.QV17_Unit_NominalSizeAnswer = "4-0x4-0" AndAlso IsVisible(WinInfo.Q17_Unit_NominalSize)
                If (result) Then
                    If (WinInfo.CFNotSet_IsAwning) Then
                        WinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsAwning = False
                    End If
                    result = WinInfo.CF_IsAwning
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsOversized) Then
                        WinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsOversized = False
                    End If
                    result = Not WinInfo.CF_IsOversized
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVinyl) Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    result = Not WinInfo.CF_IsVinyl
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVivante) Then
                        WinInfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVivante = False
                    End If
                    result = WinInfo.CF_IsVivante
                End If
            End If
            ' Last chain: same tests, for the final accepted nominal size. If it fails too, result
            ' stays False and the window is left unchanged.
            If (Not result) Then
                result = WinInfo.QV17_Unit_NominalSizeAnswer = "3-6x4-0" AndAlso IsVisible(WinInfo.Q17_Unit_NominalSize)
                If (result) Then
                    If (WinInfo.CFNotSet_IsAwning) Then
                        WinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsAwning = False
                    End If
                    result = WinInfo.CF_IsAwning
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsOversized) Then
                        WinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsOversized = False
                    End If
                    result = Not WinInfo.CF_IsOversized
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsSubUnitIncludedFrame) Then
                        WinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    result = WinInfo.CF_IsSubUnitIncludedFrame
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVinyl) Then
                        WinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVinyl = False
                    End If
                    result = Not WinInfo.CF_IsVinyl
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVistaLuxe) Then
                        WinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    result = Not WinInfo.CF_IsVistaLuxe
                End If
                If (result) Then
                    If (WinInfo.CFNotSet_IsVivante) Then
                        WinInfo.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(PriceMod, m_iPriceBookID))
                        WinInfo.CFNotSet_IsVivante = False
                    End If
                    result = WinInfo.CF_IsVivante
                End If
            End If

            ' True here exactly when one of the fourteen chains passed. Otherwise this method
            ' makes no stationary hardware change for the window.
            If (result) Then
                ' CustomValue is queried with the same PriceMod and price book as the conditions,
                ' so the amount belongs to this window.
                tmpVar = CustomValue("ReturnExtraStatHrdwDeduct", New CustomPricingValueParam(PriceMod, m_iPriceBookID))

                ' Flipping the sign makes a positive return lower the price. For example, a
                ' returned 25 becomes -25, while a returned -10 would become +10.
                tmpVar *= -1

                tmpFixedPriceMod = tmpVar

                ' Sets the "Stationary Hardware" entry on this window's container to the signed
                ' amount. The history call below uses the same label and the same amount.
                PriceMod.SetPriceModValue("Stationary Hardware", tmpVar)

                ' Logs the change against window index indx, with -1 for the next three index
                ' arguments and "=" as the operation. tmpVar and tmpFixedPriceMod hold the same
                ' number, so a returned 25 appears as -25 in both places. The numeric literal and
                ' the final False are passed through as they stand.
                AddPricingHistory("Stationary Hardware", tmpVar, indx, -1, -1, -1, "=", 86901, tmpFixedPriceMod, False)

            End If
        Next
    End Sub
    
End Class
