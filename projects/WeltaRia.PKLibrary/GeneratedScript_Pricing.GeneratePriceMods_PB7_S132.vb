' Applies two price adjustments to each window of a unit, both limited to series 37 radius windows
' whose nominal size answer is not "Oversized", for which IsImpact holds and which are
' casement/awning, double-hung, single-hung or sliding-door transoms. Each adjustment is a chain
' of alternatives, and each alternative is a short-circuited run of checks on the window's answers
' and on named custom conditions. Condition results are cached on the window record through
' CFNotSet_/CF_ pairs, so each condition is asked at most once per window pass. The first rule
' covers insulated glass with no loose frame, sash or glass, and replaces "Insulated Glass Deduct"
' with a custom dimensional lookup. The second covers a loose frame or no glass, and adds the same
' lookup to "Base Price". Each applied change is also written to the pricing history.
Partial Public Class GeneratedScript_Pricing
   Inherits NonCS_Pricing

   ''' <summary>
   ''' Walks windows 0 to iWindowCount - 1 and evaluates the two rules below independently for each
   ''' one, so a window can receive both adjustments. m_lUnitPriceMods, lWinInfos and lGaInfos each
   ''' need at least iWindowCount entries, and lWsInfos needs at least iWindowsetCount. A window
   ''' count of zero leaves every price mod untouched.
   ''' </summary>
   <JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S132(iWindowCount As Integer, iMullCount As Integer, iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
      ' Holds the lookup value before anything is added to it. It is passed to AddPricingHistory
      ' next to the final value, so the history shows both amounts, e.g. raw 40 and final 540.
      Dim dRawResult As Single
      Dim dResult As Single
      Dim gaInfo As GrilleAppInfo_PB7
      ' Outcome of the current rule. Every alternative reassigns it, and its value after each
      ' chain decides whether that rule's price change is applied.
      Dim bResult As Boolean
      ' Price-mod container for the window at the same index as winfo. The custom conditions are
      ' given it as a parameter, and the price changes are written to it.
      Dim pmc As PriceModContainer
      Dim winfo As WindowInfo_PB7
      ' Declared outside the window loop and never reset, so a window that belongs to no window
      ' set keeps the set found for an earlier window.
      Dim ws As WindowSetInfo_PB7 = Nothing

      For iW As Integer = 0 To iWindowCount - 1
         ' The loop index addresses m_lUnitPriceMods and lWinInfos alike, so both lists must hold
         ' the windows in the same order.
         pmc = Me.m_lUnitPriceMods(iW)
         winfo = lWinInfos(iW)
         ' get the wp_ga_info from the window
         gaInfo = lGaInfos(iW)
         ' Linear search for the first window set whose Windows collection holds this window; Exit
         ' For keeps the first match if the window appears in more than one set.
         For iWs As Integer = 0 To iWindowsetCount - 1
            If lWsInfos(iWs).windowSet.Windows.Contains(winfo.oWindow) Then
               ws = lWsInfos(iWs)
               Exit For
            End If
         Next

         ' First alternative of the glass-deduct rule. The fixed checks are joined with AndAlso,
         ' so IsVisible is called only once series, radius, size and glass answer all match. The
         ' steps below then add the custom conditions, each one running only while bResult is
         ' still True.
         bResult = (winfo.iSeriesID = 37) AndAlso _
             (winfo.bIsRadius) AndAlso _
             (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso _
             (winfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso _
             IsVisible(winfo.Q23_Glass_Glass)

         If bResult Then
            ' CFNotSet_ and CF_ form a lazy cache. The named condition goes through
            ' CustomCondition only the first time this window needs it. The flag is then cleared,
            ' so later alternatives and the base-price rule reuse CF_IsCasementAwningTransom
            ' instead of asking again.
            If winfo.CFNotSet_IsCasementAwningTransom Then
               winfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
               winfo.CFNotSet_IsCasementAwningTransom = False
            End If
            ' The casement/awning transom check sets this alternative apart from the three below,
            ' which swap in double-hung, single-hung and sliding-door transom checks and keep the
            ' other checks.
            bResult = (winfo.CF_IsCasementAwningTransom)
         End If
         If bResult Then
            ' Each step is guarded by If bResult, so the order of steps decides which custom
            ' conditions are evaluated at all. A window that fails the transom check above never
            ' triggers IsImpact in this alternative.
            If winfo.CFNotSet_IsImpact Then
               winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
               winfo.CFNotSet_IsImpact = False
            End If
            bResult = (winfo.CF_IsImpact)
         End If
         If bResult Then
            If winfo.CFNotSet_IsLooseFrameOrSash Then
               winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
               winfo.CFNotSet_IsLooseFrameOrSash = False
            End If
            ' Loose frame or sash, loose glass and KVW pocket replacement are exclusions: the
            ' cached result is negated, so a True condition rejects the window.
            bResult = (Not winfo.CF_IsLooseFrameOrSash)
         End If
         If bResult Then
            If winfo.CFNotSet_IsLooseGlass Then
               winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
               winfo.CFNotSet_IsLooseGlass = False
            End If
            bResult = (Not winfo.CF_IsLooseGlass)
         End If
         If bResult Then
            If winfo.CFNotSet_KVWPocketReplacement Then
               winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
               winfo.CFNotSet_KVWPocketReplacement = False
            End If
            bResult = (Not winfo.CF_KVWPocketReplacement)
         End If
         ' Second alternative, tried only when the first failed. It repeats the fixed checks
         ' because the first chain overwrote bResult.
         If Not bResult Then
            bResult = (winfo.iSeriesID = 37) AndAlso _
                (winfo.bIsRadius) AndAlso _
                (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso _
                (winfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso _
                IsVisible(winfo.Q23_Glass_Glass)

            If bResult Then
               If winfo.CFNotSet_IsDoubleHungTransom Then
                  winfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_IsDoubleHungTransom = False
               End If
               bResult = (winfo.CF_IsDoubleHungTransom)
            End If
            If bResult Then
               ' If the first alternative already evaluated IsImpact, the cached CF_IsImpact is
               ' used here without another CustomCondition call.
               If winfo.CFNotSet_IsImpact Then
                  winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_IsImpact = False
               End If
               bResult = (winfo.CF_IsImpact)
            End If
            If bResult Then
               If winfo.CFNotSet_IsLooseFrameOrSash Then
                  winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_IsLooseFrameOrSash = False
               End If
               bResult = (Not winfo.CF_IsLooseFrameOrSash)
            End If
            If bResult Then
               If winfo.CFNotSet_IsLooseGlass Then
                  winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_IsLooseGlass = False
               End If
               bResult = (Not winfo.CF_IsLooseGlass)
            End If
            If bResult Then
               If winfo.CFNotSet_KVWPocketReplacement Then
                  winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_KVWPocketReplacement = False
               End If
               bResult = (Not winfo.CF_KVWPocketReplacement)
            End If
            ' Third alternative, for single-hung transoms. Here the transom check comes after the
            ' impact and loose checks, so those conditions are asked before IsSingleHungTransom.
            If Not bResult Then
               bResult = (winfo.iSeriesID = 37) AndAlso _
                   (winfo.bIsRadius) AndAlso _
                   (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso _
                   (winfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso _
                   IsVisible(winfo.Q23_Glass_Glass)

               If bResult Then
                  If winfo.CFNotSet_IsImpact Then
                     winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_IsImpact = False
                  End If
                  bResult = (winfo.CF_IsImpact)
               End If
               If bResult Then
                  If winfo.CFNotSet_IsLooseFrameOrSash Then
                     winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_IsLooseFrameOrSash = False
                  End If
                  bResult = (Not winfo.CF_IsLooseFrameOrSash)
               End If
               If bResult Then
                  If winfo.CFNotSet_IsLooseGlass Then
                     winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_IsLooseGlass = False
                  End If
                  bResult = (Not winfo.CF_IsLooseGlass)
               End If
               If bResult Then
                  If winfo.CFNotSet_IsSingleHungTransom Then
                     winfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_IsSingleHungTransom = False
                  End If
                  bResult = (winfo.CF_IsSingleHungTransom)
               End If
               If bResult Then
                  If winfo.CFNotSet_KVWPocketReplacement Then
                     winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_KVWPocketReplacement = False
                  End If
                  bResult = (Not winfo.CF_KVWPocketReplacement)
               End If
               ' Fourth and last alternative, for sliding-door transoms. If it also fails, bResult
               ' stays False and the glass deduct is skipped for this window.
               If Not bResult Then
                  bResult = (winfo.iSeriesID = 37) AndAlso _
                      (winfo.bIsRadius) AndAlso _
                      (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso _
                      (winfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso _
                      IsVisible(winfo.Q23_Glass_Glass)

                  If bResult Then
                     If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                     End If
                     bResult = (winfo.CF_IsImpact)
                  End If
                  If bResult Then
                     If winfo.CFNotSet_IsLooseFrameOrSash Then
                        winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrameOrSash = False
                     End If
                     bResult = (Not winfo.CF_IsLooseFrameOrSash)
                  End If
                  If bResult Then
                     If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                     End If
                     bResult = (Not winfo.CF_IsLooseGlass)
                  End If
                  If bResult Then
                     If winfo.CFNotSet_IsSlidingDoorTransom Then
                        winfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_IsSlidingDoorTransom = False
                     End If
                     bResult = (winfo.CF_IsSlidingDoorTransom)
                  End If
                  If bResult Then
                     If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                     End If
                     bResult = (Not winfo.CF_KVWPocketReplacement)
                  End If
               End If
            End If
         End If
         ' Example: a series 37 radius window, size not Oversized, glass Insulated with Q23
         ' visible, impact, with no loose frame, sash or glass, no KVW pocket replacement and a
         ' single-hung transom. It fails the first two alternatives at the transom check, passes
         ' the third and arrives here once.
         If bResult Then
            ' Reads the named table from the custom dimension set with no rounding.
            ' SetPriceModValue below replaces whatever Insulated Glass Deduct held, so a lookup of
            ' 25 leaves the mod at 25, with nothing added to a previous value.
            dResult = Me.DimensionalLookup(pmc.ContainingUnit, Nothing, DimensionSets.ds_Custom, False, Data.RoundFirst.RoundNone, "WindquestRadiusTransom-Impact", 0)
            dRawResult = dResult
            pmc.SetPriceModValue("Insulated Glass Deduct", dResult)
            ' Logged with "=" to mark a replacement; dRawResult equals dResult because nothing was
            ' added.
            AddPricingHistory("Insulated Glass Deduct", dResult, iW, -1.0F, CType(-1, SubUnitTypes), -1.0F, "=", 86344, dRawResult, False)
         End If
         ' Base-price rule, evaluated for every window whatever the glass-deduct outcome was. It
         ' has no glass-answer or visibility check, and it requires IsLooseFrame to be True
         ' instead of excluding a loose frame or sash.
         bResult = (winfo.iSeriesID = 37) AndAlso _
             (winfo.bIsRadius) AndAlso _
             (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized")

         If bResult Then
            If winfo.CFNotSet_IsCasementAwningTransom Then
               winfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
               winfo.CFNotSet_IsCasementAwningTransom = False
            End If
            bResult = (winfo.CF_IsCasementAwningTransom)
         End If
         If bResult Then
            If winfo.CFNotSet_IsImpact Then
               winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
               winfo.CFNotSet_IsImpact = False
            End If
            bResult = (winfo.CF_IsImpact)
         End If
         If bResult Then
            ' IsLooseFrame has its own cache flag, separate from IsLooseFrameOrSash, so it is
            ' evaluated here even when IsLooseFrameOrSash is already known.
            If winfo.CFNotSet_IsLooseFrame Then
               winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
               winfo.CFNotSet_IsLooseFrame = False
            End If
            bResult = (winfo.CF_IsLooseFrame)
         End If
         If bResult Then
            If winfo.CFNotSet_KVWPocketReplacement Then
               winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
               winfo.CFNotSet_KVWPocketReplacement = False
            End If
            bResult = (Not winfo.CF_KVWPocketReplacement)
         End If
         ' Double-hung alternative of the loose-frame case, tried only after the casement/awning
         ' one failed.
         If Not bResult Then
            bResult = (winfo.iSeriesID = 37) AndAlso _
                (winfo.bIsRadius) AndAlso _
                (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized")

            If bResult Then
               If winfo.CFNotSet_IsDoubleHungTransom Then
                  winfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_IsDoubleHungTransom = False
               End If
               bResult = (winfo.CF_IsDoubleHungTransom)
            End If
            If bResult Then
               If winfo.CFNotSet_IsImpact Then
                  winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_IsImpact = False
               End If
               bResult = (winfo.CF_IsImpact)
            End If
            If bResult Then
               If winfo.CFNotSet_IsLooseFrame Then
                  winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_IsLooseFrame = False
               End If
               bResult = (winfo.CF_IsLooseFrame)
            End If
            If bResult Then
               If winfo.CFNotSet_KVWPocketReplacement Then
                  winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_KVWPocketReplacement = False
               End If
               bResult = (Not winfo.CF_KVWPocketReplacement)
            End If
            ' Single-hung alternative of the loose-frame case; the transom type is checked after
            ' impact and loose frame.
            If Not bResult Then
               bResult = (winfo.iSeriesID = 37) AndAlso _
                   (winfo.bIsRadius) AndAlso _
                   (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized")

               If bResult Then
                  If winfo.CFNotSet_IsImpact Then
                     winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_IsImpact = False
                  End If
                  bResult = (winfo.CF_IsImpact)
               End If
               If bResult Then
                  If winfo.CFNotSet_IsLooseFrame Then
                     winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_IsLooseFrame = False
                  End If
                  bResult = (winfo.CF_IsLooseFrame)
               End If
               If bResult Then
                  If winfo.CFNotSet_IsSingleHungTransom Then
                     winfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_IsSingleHungTransom = False
                  End If
                  bResult = (winfo.CF_IsSingleHungTransom)
               End If
               If bResult Then
                  If winfo.CFNotSet_KVWPocketReplacement Then
                     winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_KVWPocketReplacement = False
                  End If
                  bResult = (Not winfo.CF_KVWPocketReplacement)
               End If
               ' Sliding-door alternative, the last one of the loose-frame case.
               If Not bResult Then
                  bResult = (winfo.iSeriesID = 37) AndAlso _
                      (winfo.bIsRadius) AndAlso _
                      (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized")

                  If bResult Then
                     If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                     End If
                     bResult = (winfo.CF_IsImpact)
                  End If
                  If bResult Then
                     If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                     End If
                     bResult = (winfo.CF_IsLooseFrame)
                  End If
                  If bResult Then
                     If winfo.CFNotSet_IsSlidingDoorTransom Then
                        winfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_IsSlidingDoorTransom = False
                     End If
                     bResult = (winfo.CF_IsSlidingDoorTransom)
                  End If
                  If bResult Then
                     If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                     End If
                     bResult = (Not winfo.CF_KVWPocketReplacement)
                  End If
               End If
            End If
         End If
         ' No-glass case, tried only when every loose-frame alternative failed. It feeds the same
         ' Base Price addition, so a window meeting both cases gets the addition only once. It
         ' needs glass answer "No Glass" with Q23 visible, but it has no loose-frame or
         ' loose-glass checks.
         If Not bResult Then
            bResult = (winfo.iSeriesID = 37) AndAlso _
                (winfo.bIsRadius) AndAlso _
                (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso _
                (winfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso _
                IsVisible(winfo.Q23_Glass_Glass)

            ' Example: a window with glass answer Insulated and IsLooseFrame False fails all four
            ' loose-frame alternatives and then fails the fixed checks above at the glass answer,
            ' so only the glass deduct can apply to it.
            If bResult Then
               If winfo.CFNotSet_IsCasementAwningTransom Then
                  winfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_IsCasementAwningTransom = False
               End If
               bResult = (winfo.CF_IsCasementAwningTransom)
            End If
            If bResult Then
               If winfo.CFNotSet_IsImpact Then
                  winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_IsImpact = False
               End If
               bResult = (winfo.CF_IsImpact)
            End If
            If bResult Then
               If winfo.CFNotSet_KVWPocketReplacement Then
                  winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                  winfo.CFNotSet_KVWPocketReplacement = False
               End If
               bResult = (Not winfo.CF_KVWPocketReplacement)
            End If
            ' Double-hung alternative of the no-glass case, tried after the casement/awning one
            ' failed.
            If Not bResult Then
               bResult = (winfo.iSeriesID = 37) AndAlso _
                   (winfo.bIsRadius) AndAlso _
                   (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso _
                   (winfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso _
                   IsVisible(winfo.Q23_Glass_Glass)

               If bResult Then
                  If winfo.CFNotSet_IsDoubleHungTransom Then
                     winfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_IsDoubleHungTransom = False
                  End If
                  bResult = (winfo.CF_IsDoubleHungTransom)
               End If
               If bResult Then
                  If winfo.CFNotSet_IsImpact Then
                     winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_IsImpact = False
                  End If
                  bResult = (winfo.CF_IsImpact)
               End If
               If bResult Then
                  If winfo.CFNotSet_KVWPocketReplacement Then
                     winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                     winfo.CFNotSet_KVWPocketReplacement = False
                  End If
                  bResult = (Not winfo.CF_KVWPocketReplacement)
               End If
               ' Single-hung alternative of the no-glass case.
               If Not bResult Then
                  bResult = (winfo.iSeriesID = 37) AndAlso _
                      (winfo.bIsRadius) AndAlso _
                      (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso _
                      (winfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso _
                      IsVisible(winfo.Q23_Glass_Glass)

                  If bResult Then
                     If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                     End If
                     bResult = (winfo.CF_IsImpact)
                  End If
                  If bResult Then
                     If winfo.CFNotSet_IsSingleHungTransom Then
                        winfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_IsSingleHungTransom = False
                     End If
                     bResult = (winfo.CF_IsSingleHungTransom)
                  End If
                  If bResult Then
                     If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                     End If
                     bResult = (Not winfo.CF_KVWPocketReplacement)
                  End If
                  ' Sliding-door alternative of the no-glass case. If it fails too, Base Price
                  ' stays unchanged for this window.
                  If Not bResult Then
                     bResult = (winfo.iSeriesID = 37) AndAlso _
                         (winfo.bIsRadius) AndAlso _
                         (winfo.QV17_Unit_NominalSizeAnswer <> "Oversized") AndAlso _
                         (winfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso _
                         IsVisible(winfo.Q23_Glass_Glass)

                     If bResult Then
                        If winfo.CFNotSet_IsImpact Then
                           winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                           winfo.CFNotSet_IsImpact = False
                        End If
                        bResult = (winfo.CF_IsImpact)
                     End If
                     If bResult Then
                        If winfo.CFNotSet_IsSlidingDoorTransom Then
                           winfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                           winfo.CFNotSet_IsSlidingDoorTransom = False
                        End If
                        bResult = (winfo.CF_IsSlidingDoorTransom)
                     End If
                     If bResult Then
                        If winfo.CFNotSet_KVWPocketReplacement Then
                           winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                           winfo.CFNotSet_KVWPocketReplacement = False
                        End If
                        bResult = (Not winfo.CF_KVWPocketReplacement)
                     End If
                  End If
               End If
            End If
         End If
         ' Uses the same lookup table as the glass deduct. The current Base Price is read before
         ' the new value is written, so earlier changes are kept: with Base Price 500 and a lookup
         ' of 40, Base Price becomes 540.
         If bResult Then
            dResult = Me.DimensionalLookup(pmc.ContainingUnit, Nothing, DimensionSets.ds_Custom, False, Data.RoundFirst.RoundNone, "WindquestRadiusTransom-Impact", 0)
            dRawResult = dResult
            dResult += pmc.GetPriceModValue("Base Price")
            pmc.SetPriceModValue("Base Price", dResult)
            ' Logged with "+" and with dRawResult, so the history holds both the added 40 and the
            ' resulting 540.
            AddPricingHistory("Base Price", dResult, iW, -1.0F, CType(-1, SubUnitTypes), -1.0F, "+", 86345, dRawResult, False)
         End If

      Next
   End Sub

End Class
