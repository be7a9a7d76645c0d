' Computes per-window price adjustments for one price book. For each window it takes the price-mod
' container and the window info at the same position, finds the window set that holds the window,
' and then runs four independent rule blocks in a fixed order. Two blocks set "Insulated Glass
' Deduct" from a lookup table: one for standard-shape series 37 transoms and one for vinyl
' exterior doors. The other two blocks add a lookup amount to "Base Price", for loose-frame or
' glassless transoms and for loose-frame or loose-sash doors. Each rule is an ordered chain of
' answer tests, visibility checks and named custom conditions, and the condition results are
' cached on the window info object so that later blocks can read them. Every write to a container
' is paired with an AddPricingHistory call that records the stored value, the operator and the
' increment.
Imports System.Math
Imports System.Collections.Generic
Imports WeltaRia.Core
Imports WeltaRia.Data
Imports WeltaRia.Interface


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Pricing System PE67.evdavik"
#Region "GeneratePriceMods Methods"
    ''' <summary>
    ''' Runs once per window, in index order, and writes its results onto that window's price-mod
    ''' container. Entry i of m_lUnitPriceMods, lWinInfos and lGaInfos must describe the same
    ''' window, and each must hold at least iWindowCount entries, or a lookup throws or the wrong
    ''' unit is priced. A count of zero prices nothing.
    ''' </summary>
    <JitInPKCachingAttribute()> Private Sub GeneratePriceMods_PB7_S133(ByVal iWindowCount As Integer, _
                               ByVal iMullCount As Integer, _
                               ByVal iWindowsetCount As Integer, _
                               ByVal oWrap As AVSAWrapping, _
                               ByVal wrapProps As WrapInfo_PB7, _
                               ByVal lWsInfos() As WindowSetInfo_PB7, _
                               ByVal lMullInfos() As MullInfo_PB7, _
                               ByVal lWinInfos() As WindowInfo_PB7, _
                               ByVal lGaInfos() As GrilleAppInfo_PB7, _
                               ByVal lGlassInfos()() As GlassInfo_PB7, _
                               ByVal lSlabInfos()() As SlabInfo_PB7, _
                               ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

#Region "Setting local variables from the arguments"
        ' dFactoredBasePriceMod keeps the looked-up step on its own. dUnfactoredBasePriceMod holds
        ' the value actually stored on the container, which for Base Price is the new running
        ' total.
        Dim dFactoredBasePriceMod As Single
        Dim dUnfactoredBasePriceMod As Single
        ' With references only get setup if they're needed by the pricing or if they're likely
        '   to be used by custom script
        Dim oGrilleApp As GeneratedScript_Pricing.GrilleAppInfo_PB7
        ' Each pricing block below assigns bCondition afresh, so one block's outcome never carries
        ' into the next. Inside a block, each "If Not bCondition" section is another alternative,
        ' tried only when every alternative before it has failed.
        Dim bCondition As Boolean
        Dim WinSetInfo As GeneratedScript_Pricing.WindowSetInfo_PB7 = Nothing

        ' This container receives every SetPriceModValue call. It is also wrapped into each
        ' CustomPricingConditionParam, so every custom condition sees the same unit that is being
        ' priced.
        Dim uinfo As NonCS_Pricing.PriceModContainer
        ' This object carries both the question answers that the tests read and the CF_/CFNotSet_
        ' cache fields. Because the cache lives here and not in a local variable, a value stored
        ' in one block is still there for every later block in the same iteration.
        Dim winfo As GeneratedScript_Pricing.WindowInfo_PB7
        ' This is both the loop counter and the window index passed to AddPricingHistory, which
        ' ties each history entry to its position in the lists.
        Dim iCurPriceMod As Integer = 0
#End Region

#Region "Loop through each Window and run the correct pricing"
        ' With iWindowCount 3, the loop visits indices 0, 1 and 2. A negative count also runs no
        ' iteration, because the end value, -2 or lower, is below the start value of 0.
        For iCurPriceMod = 0 To iWindowCount - 1
            ' The list is read by position, so its order must match lWinInfos.
            uinfo = CType(m_lUnitPriceMods, List(Of NonCS_Pricing.PriceModContainer))(iCurPriceMod)
            ' The rule tests below read winfo, but every lookup reads uinfo.ContainingUnit. If the
            ' two entries at this index described different units, the conditions would be judged
            ' on one window and the price taken from another.
            winfo = lWinInfos(iCurPriceMod)
            oGrilleApp = lGaInfos(iCurPriceMod)
            ' Scan window set list to find the window set containing this window
            Dim iCurWinSetInfo As Integer
            ' This is a linear scan in lWsInfos order. Only the first iWindowsetCount entries are
            ' examined, so that count must not exceed the array length or the indexing throws.
            For iCurWinSetInfo = 0 To iWindowsetCount - 1
                ' CType to ArrayList throws InvalidCastException if Windows holds any other
                ' collection type. ArrayList.Contains compares with Equals, so a match depends on
                ' how the window type defines equality, which is reference identity unless it is
                ' overridden.
                If (CType(lWsInfos(iCurWinSetInfo).windowSet.Windows, ArrayList).Contains(winfo.oWindow)) Then
                    WinSetInfo = lWsInfos(iCurWinSetInfo)
                    ' Exit For leaves only this inner loop. If several sets contain the window,
                    ' the first one listed is kept and the rest are never checked.
                    Exit For
                End If
            Next

            ' Insulated glass deduct (casement/awning, double hung, single hung or sliding door transom)
            bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            ' An answer counts only while its question is visible, so a leftover "Insulated"
            ' answer on a hidden glass question does not trigger the deduct.
            bCondition = bCondition AndAlso winfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winfo.Q23_Glass_Glass)
            ' These are the base tests for the first alternative. AndAlso short-circuits, so
            ' IsVisible is called only once the answer already equals "Insulated". The size test,
            ' unlike the glass test, ignores visibility, so a hidden "Oversized" answer still
            ' blocks the deduct. A missing size answer never equals "Oversized", so it passes.
            If bCondition Then
                ' Each custom condition is evaluated at most once per window. The CFNotSet flag is
                ' cleared after the first call, and every later block reads the cached CF value.
                ' Because each chain short-circuits, a condition is evaluated and cached only
                ' after every earlier test in its chain has passed.
                If winfo.CFNotSet_IsCasementAwningTransom Then
                    ' Each call gets a fresh parameter object that holds uinfo and m_iPriceBookID.
                    ' The condition name is the only argument that differs between these calls, so
                    ' the name alone selects which rule runs.
                    winfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    ' Clearing the flag after storing the result is what lets later blocks read
                    ' CF_IsCasementAwningTransom instead of calling again. If the flag stayed set,
                    ' the same condition would be re-run in every block that tests it.
                    winfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' This alternative is the casement/awning case. It needs a positive match here,
                ' while the three tests that follow each need a negative result.
                bCondition = winfo.CF_IsCasementAwningTransom
            End If
            If bCondition Then
                If winfo.CFNotSet_IsImpact Then
                    winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsImpact = False
                End If
                ' The result is negated, so a window flagged IsImpact ends this alternative, and
                ' control drops to the double hung alternative below.
                bCondition = Not winfo.CF_IsImpact
            End If
            If bCondition Then
                If winfo.CFNotSet_IsLooseFrameOrSash Then
                    winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Any unit flagged IsLooseFrameOrSash is rejected by every deduct alternative. The
                ' Base Price block below tests the separately cached IsLooseFrame positively
                ' instead.
                bCondition = Not winfo.CF_IsLooseFrameOrSash
            End If
            If bCondition Then
                If winfo.CFNotSet_IsLooseGlass Then
                    winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseGlass = False
                End If
                ' Loose-glass units are dropped here and again in each later deduct alternative,
                ' so they never receive the transom deduct.
                bCondition = Not winfo.CF_IsLooseGlass
            End If
            If bCondition Then
                ' Every alternative in this method ends by excluding KVWPocketReplacement units,
                ' so such a unit gets none of these adjustments.
                If winfo.CFNotSet_KVWPocketReplacement Then
                    winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_KVWPocketReplacement = False
                End If
                ' Trace: for a casement/awning transom with IsImpact, IsLooseFrameOrSash,
                ' IsLooseGlass and KVWPocketReplacement all false, bCondition is True at this
                ' point. The three "If Not" alternatives below are then skipped and the deduct is
                ' written, with all five condition results already cached for the later blocks.
                bCondition = Not winfo.CF_KVWPocketReplacement
            End If
            ' The alternatives are tried in turn for double hung, single hung and sliding door
            ' transoms. Each one repeats the series, shape, size and glass tests because
            ' bCondition is false on entry.
            If Not bCondition Then
                ' The base tests restart from scratch here. This alternative runs whenever the
                ' first one failed, whether it failed at a base test or at a custom condition.
                bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bCondition = bCondition AndAlso winfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winfo.Q23_Glass_Glass)
                If bCondition Then
                    If winfo.CFNotSet_IsDoubleHungTransom Then
                        ' Example: if IsCasementAwningTransom was false and IsDoubleHungTransom is
                        ' true, the first alternative stopped after one custom call. This
                        ' alternative makes the double hung call and then evaluates the impact,
                        ' loose and pocket conditions for the first time.
                        winfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = winfo.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsImpact Then
                        ' If an earlier alternative already evaluated IsImpact, its flag is clear
                        ' and the cached value is reused here without a new call.
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                    End If
                    bCondition = Not winfo.CF_IsImpact
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsLooseFrameOrSash Then
                        winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCondition = Not winfo.CF_IsLooseFrameOrSash
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' This is the third alternative, for the single hung transom. It is reached only when
            ' neither the casement/awning nor the double hung alternative matched.
            If Not bCondition Then
                bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bCondition = bCondition AndAlso winfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winfo.Q23_Glass_Glass)
                If bCondition Then
                    ' In this alternative the impact and loose checks come before the transom
                    ' test. An AndAlso chain gives the same result in any order. Only the set of
                    ' custom conditions that get evaluated and cached for this window changes.
                    If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                    End If
                    bCondition = Not winfo.CF_IsImpact
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsLooseFrameOrSash Then
                        winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCondition = Not winfo.CF_IsLooseFrameOrSash
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsSingleHungTransom Then
                        winfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    ' The transom test sits fourth here. By the time IsSingleHungTransom is
                    ' called, IsImpact, IsLooseFrameOrSash and IsLooseGlass are already cached,
                    ' and a single hung impact unit never calls IsSingleHungTransom at all.
                    bCondition = winfo.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' This is the fourth and last deduct alternative, for sliding door transoms. If it
            ' also fails, bCondition stays False and no deduct is written for this window.
            If Not bCondition Then
                bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bCondition = bCondition AndAlso winfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winfo.Q23_Glass_Glass)
                If bCondition Then
                    If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                    End If
                    bCondition = Not winfo.CF_IsImpact
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsLooseFrameOrSash Then
                        winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCondition = Not winfo.CF_IsLooseFrameOrSash
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsSlidingDoorTransom Then
                        winfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    ' Only a positive IsSlidingDoorTransom lets this last alternative continue to
                    ' the pocket test.
                    bCondition = winfo.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' Assigns the deduct outright and logs it with "=", so a later block that also sets
            ' "Insulated Glass Deduct" replaces this value rather than adding to it.
            If bCondition Then
                ' All four lookups in this method pass the same Nothing, DimensionSets.WOW, False
                ' and 0 arguments, and only the rounding order and the table name vary. This
                ' lookup and the transom Base Price lookup below are identical, so they return the
                ' same amount for a given unit.
                dUnfactoredBasePriceMod = DimensionalLookup(uinfo.ContainingUnit, Nothing, DimensionSets.WOW, False, WeltaRia.Data.RoundFirst.Height, "WindquestGEOInsDeduct-NonImpact", 0)
                ' Both variables hold the same number here because a deduct is stored as looked
                ' up. The two values diverge only in the Base Price blocks, where the unfactored
                ' one becomes a running total.
                dFactoredBasePriceMod = dUnfactoredBasePriceMod
                uinfo.SetPriceModValue("Insulated Glass Deduct", dUnfactoredBasePriceMod)
                ' Every history call in this method passes the mod name, the stored value, the
                ' window index, three -1 values, the operator, a number distinct to each of the
                ' four blocks (86346 to 86349), the factored increment and False.
                AddPricingHistory("Insulated Glass Deduct", dUnfactoredBasePriceMod, iCurPriceMod, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86346, dFactoredBasePriceMod, False)
            End If

            ' Base price adjustment for loose frame or no glass transoms
            bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            ' The first four alternatives of this block test transom type, not impact,
            ' IsLooseFrame and not pocket. They have no glass test, so a loose-frame transom
            ' qualifies whatever its glass answer is.
            If bCondition Then
                If winfo.CFNotSet_IsCasementAwningTransom Then
                    winfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' For a window whose glass answer is not "Insulated", the deduct block never got
                ' past its base tests, so this is the first IsCasementAwningTransom call for that
                ' window. For an insulated window, the value comes from the cache.
                bCondition = winfo.CF_IsCasementAwningTransom
            End If
            If bCondition Then
                If winfo.CFNotSet_IsImpact Then
                    winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsImpact = False
                End If
                bCondition = Not winfo.CF_IsImpact
            End If
            If bCondition Then
                If winfo.CFNotSet_IsLooseFrame Then
                    winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrame = False
                End If
                ' This is a positive test. A unit that the deduct block rejected for being loose
                ' can match here, provided IsLooseFrame itself is true.
                bCondition = winfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If winfo.CFNotSet_KVWPocketReplacement Then
                    winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_KVWPocketReplacement = False
                End If
                bCondition = Not winfo.CF_KVWPocketReplacement
            End If
            ' This is the second alternative, for a double hung transom with a loose frame. The
            ' transom test comes first here, just as in the first alternative.
            If Not bCondition Then
                bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCondition Then
                    If winfo.CFNotSet_IsDoubleHungTransom Then
                        winfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = winfo.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                    End If
                    bCondition = Not winfo.CF_IsImpact
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = winfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' This is the third alternative, for a single hung transom with a loose frame. The
            ' transom test comes after the impact and loose-frame tests, so for most failing units
            ' it is never called here.
            If Not bCondition Then
                bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCondition Then
                    If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                    End If
                    bCondition = Not winfo.CF_IsImpact
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = winfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsSingleHungTransom Then
                        winfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = winfo.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' This is the fourth loose-frame alternative, for sliding door transoms. It keeps the
            ' same order as the single hung alternative, with the transom test after impact and
            ' loose frame.
            If Not bCondition Then
                bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCondition Then
                    If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                    End If
                    bCondition = Not winfo.CF_IsImpact
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = winfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsSlidingDoorTransom Then
                        winfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = winfo.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' From here the four alternatives require a visible "No Glass" answer and drop the
            ' loose-frame test, so either a loose frame or no glass qualifies.
            If Not bCondition Then
                bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                ' IsVisible is checked only after the answer equals "No Glass". A hidden question
                ' that still holds "No Glass" fails these four alternatives, which leaves the
                ' loose-frame alternatives above as the unit's only way into this block.
                bCondition = bCondition AndAlso winfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(winfo.Q23_Glass_Glass)
                If bCondition Then
                    If winfo.CFNotSet_IsCasementAwningTransom Then
                        winfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    ' Trace: a casement/awning transom with a visible "No Glass" answer and
                    ' IsLooseFrame false fails alternative one at IsLooseFrame, and fails two to
                    ' four at their transom or loose-frame tests. It passes here using the cached
                    ' transom and IsImpact values, and KVWPocketReplacement is called for the
                    ' first time, because the deduct block never reached it.
                    bCondition = winfo.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                    End If
                    bCondition = Not winfo.CF_IsImpact
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' This is the sixth alternative, for a double hung transom with no glass. It needs no
            ' loose-frame result at all.
            If Not bCondition Then
                bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bCondition = bCondition AndAlso winfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(winfo.Q23_Glass_Glass)
                If bCondition Then
                    If winfo.CFNotSet_IsDoubleHungTransom Then
                        winfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = winfo.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                    End If
                    bCondition = Not winfo.CF_IsImpact
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' This is the seventh alternative, for a single hung transom with no glass. The impact
            ' test runs before the transom test here.
            If Not bCondition Then
                bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bCondition = bCondition AndAlso winfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(winfo.Q23_Glass_Glass)
                If bCondition Then
                    If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                    End If
                    bCondition = Not winfo.CF_IsImpact
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsSingleHungTransom Then
                        winfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = winfo.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' This is the eighth and last alternative, for a sliding door transom with no glass.
            ' If all eight alternatives fail, Base Price is left untouched for this window.
            If Not bCondition Then
                bCondition = winfo.iShape = WeltaRia.WindowTypes.Standard AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bCondition = bCondition AndAlso winfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(winfo.Q23_Glass_Glass)
                If bCondition Then
                    If winfo.CFNotSet_IsImpact Then
                        winfo.CF_IsImpact = CustomCondition("IsImpact", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsImpact = False
                    End If
                    bCondition = Not winfo.CF_IsImpact
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsSlidingDoorTransom Then
                        winfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = winfo.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' Uses the same lookup table as the insulated deduct but adds the amount to the
            ' current Base Price instead of setting a deduct. Example: a lookup of 40 on a base of
            ' 300 stores 340, and the history receives 340 as the value and 40 as the factored
            ' step.
            If bCondition Then
                ' This uses the same table and arguments as the transom deduct lookup, so the
                ' increment equals the amount that the deduct block would look up for the same
                ' unit.
                dUnfactoredBasePriceMod = DimensionalLookup(uinfo.ContainingUnit, Nothing, DimensionSets.WOW, False, WeltaRia.Data.RoundFirst.Height, "WindquestGEOInsDeduct-NonImpact", 0)
                dFactoredBasePriceMod = dUnfactoredBasePriceMod
                ' dFactoredBasePriceMod was copied before this addition, so it still holds only
                ' the increment while dUnfactoredBasePriceMod becomes the new total.
                dUnfactoredBasePriceMod = dUnfactoredBasePriceMod + uinfo.GetPriceModValue("Base Price")
                ' The new total is written back before the history call, so the history value and
                ' the container agree. Any later block that reads Base Price sees this sum. For
                ' example, if this block raised Base Price from 200 to 230 and the door block
                ' later adds 15, the door block reads 230 and stores 245.
                uinfo.SetPriceModValue("Base Price", dUnfactoredBasePriceMod)
                ' The "+" operator marks this entry as an increment: the value argument carries
                ' the new total and the factored argument carries the step.
                AddPricingHistory("Base Price", dUnfactoredBasePriceMod, iCurPriceMod, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 86347, dFactoredBasePriceMod, False)
            End If

            ' Insulated glass deduct for vinyl exterior doors
            bCondition = winfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(winfo.Q20_Unit_Hinging)
            ' These are the base tests for the door deduct. The hinging answer must differ from
            ' "SDLT" and its question must be visible, so a hidden hinging question fails the
            ' block whatever its answer is. Shape and series are not tested in either door block.
            bCondition = bCondition AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bCondition = bCondition AndAlso winfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winfo.Q23_Glass_Glass)
            If bCondition Then
                If winfo.CFNotSet_IsExteriorDoor Then
                    winfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsExteriorDoor = False
                End If
                ' IsExteriorDoor is the first custom call in this block. It and IsFrenchHinged are
                ' cached here for the door Base Price block below, which tests both again.
                bCondition = winfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winfo.CFNotSet_IsFrenchHinged Then
                    winfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsFrenchHinged = False
                End If
                ' French hinged doors are excluded from the deduct here and from both door Base
                ' Price alternatives below.
                bCondition = Not winfo.CF_IsFrenchHinged
            End If
            If bCondition Then
                If winfo.CFNotSet_IsLooseFrameOrSash Then
                    winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' This is the same exclusion used in the transom deduct. If that block already
                ' reached IsLooseFrameOrSash for this window, the cached value is reused.
                bCondition = Not winfo.CF_IsLooseFrameOrSash
            End If
            If bCondition Then
                If winfo.CFNotSet_IsLooseGlass Then
                    winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not winfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If winfo.CFNotSet_IsVinyl Then
                    winfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsVinyl = False
                End If
                ' IsVinyl comes late in the chain, so it is called only for exterior doors that
                ' already passed the French hinged, loose and glass tests.
                bCondition = winfo.CF_IsVinyl
            End If
            If bCondition Then
                If winfo.CFNotSet_KVWPocketReplacement Then
                    winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_KVWPocketReplacement = False
                End If
                bCondition = Not winfo.CF_KVWPocketReplacement
            End If
            If bCondition Then
                ' This table is looked up with width-first rounding, where the transom lookups use
                ' height-first rounding.
                dUnfactoredBasePriceMod = DimensionalLookup(uinfo.ContainingUnit, Nothing, DimensionSets.WOW, False, WeltaRia.Data.RoundFirst.Width, "LatitudeXDInsDeduct", 0)
                dFactoredBasePriceMod = dUnfactoredBasePriceMod
                ' Assigns with "=" in the same way as the transom deduct. If both deduct blocks
                ' match the same window, this one runs later and its value is the one kept.
                uinfo.SetPriceModValue("Insulated Glass Deduct", dUnfactoredBasePriceMod)
                ' Example: a window that matched the transom deduct with 50 and then this block
                ' with 70 ends with Insulated Glass Deduct at 70. The history holds two "="
                ' entries, 86346 with 50 and 86348 with 70.
                AddPricingHistory("Insulated Glass Deduct", dUnfactoredBasePriceMod, iCurPriceMod, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86348, dFactoredBasePriceMod, False)
            End If

            ' Base price adjustment for loose frame or loose sash vinyl exterior doors
            bCondition = winfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(winfo.Q20_Unit_Hinging)
            ' This first door alternative has no glass test, so a loose-frame vinyl exterior door
            ' qualifies with any glass answer. The second alternative adds the insulated test.
            bCondition = bCondition AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCondition Then
                ' Is4500 is checked only in this first alternative, so an Is4500 unit can still
                ' match the loose-sash alternative below.
                If winfo.CFNotSet_Is4500 Then
                    winfo.CF_Is4500 = CustomCondition("Is4500", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_Is4500 = False
                End If
                ' The result is negated, so a true Is4500 ends this alternative before
                ' IsExteriorDoor is consulted. For such a unit, the exterior door value is next
                ' read, from the cache or a fresh call, in the loose-sash alternative.
                bCondition = Not winfo.CF_Is4500
            End If
            If bCondition Then
                If winfo.CFNotSet_IsExteriorDoor Then
                    winfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsExteriorDoor = False
                End If
                ' This value is served from the cache whenever the door deduct block got past its
                ' base tests. Otherwise this is its first call for the window.
                bCondition = winfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If winfo.CFNotSet_IsFrenchHinged Then
                    winfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsFrenchHinged = False
                End If
                bCondition = Not winfo.CF_IsFrenchHinged
            End If
            If bCondition Then
                If winfo.CFNotSet_IsLooseFrame Then
                    winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrame = False
                End If
                ' This needs IsLooseFrame to be true, whereas the door deduct above rejected any
                ' IsLooseFrameOrSash unit.
                bCondition = winfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If winfo.CFNotSet_IsVinyl Then
                    winfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_IsVinyl = False
                End If
                bCondition = winfo.CF_IsVinyl
            End If
            If bCondition Then
                If winfo.CFNotSet_KVWPocketReplacement Then
                    winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                    winfo.CFNotSet_KVWPocketReplacement = False
                End If
                bCondition = Not winfo.CF_KVWPocketReplacement
            End If
            ' This is the second door alternative. It tests loose sash instead of loose frame,
            ' adds a visible "Insulated" answer and drops the Is4500 test.
            If Not bCondition Then
                bCondition = winfo.QV20_Unit_HingingAnswer <> "SDLT" AndAlso IsVisible(winfo.Q20_Unit_Hinging)
                bCondition = bCondition AndAlso winfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bCondition = bCondition AndAlso winfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winfo.Q23_Glass_Glass)
                If bCondition Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCondition = winfo.CF_IsExteriorDoor
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsFrenchHinged Then
                        winfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = Not winfo.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsLooseSash Then
                        winfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseSash = False
                    End If
                    ' Only a positive IsLooseSash continues. No earlier block tests IsLooseSash,
                    ' so this is always its first evaluation for the window.
                    bCondition = winfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If winfo.CFNotSet_IsVinyl Then
                        winfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = winfo.CF_IsVinyl
                End If
                If bCondition Then
                    If winfo.CFNotSet_KVWPocketReplacement Then
                        winfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(uinfo, m_iPriceBookID))
                        winfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not winfo.CF_KVWPocketReplacement
                End If
            End If
            ' Follows the same add-to-Base-Price pattern as the transom adjustment, so the history
            ' gets the new total and the looked-up increment separately.
            If bCondition Then
                ' The table and the width-first rounding match the door deduct lookup, so this
                ' increment equals the door deduct amount for the same unit.
                dUnfactoredBasePriceMod = DimensionalLookup(uinfo.ContainingUnit, Nothing, DimensionSets.WOW, False, WeltaRia.Data.RoundFirst.Width, "LatitudeXDInsDeduct", 0)
                dFactoredBasePriceMod = dUnfactoredBasePriceMod
                ' GetPriceModValue reads Base Price as it stands now, including any increment that
                ' the transom Base Price block added earlier in this iteration.
                dUnfactoredBasePriceMod = dUnfactoredBasePriceMod + uinfo.GetPriceModValue("Base Price")
                uinfo.SetPriceModValue("Base Price", dUnfactoredBasePriceMod)
                ' This entry is recorded with "+" under its own block number. The loop then moves
                ' to the next index and leaves the cache fields set on this window's info object.
                AddPricingHistory("Base Price", dUnfactoredBasePriceMod, iCurPriceMod, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 86349, dFactoredBasePriceMod, False)
            End If
        Next
#End Region
    End Sub


#End Region

#End Region

End Class
