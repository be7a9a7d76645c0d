' Runs seven glass-related price rules over each window in the job, one window at a time, and
' writes the results into that window's price-mod container from m_lUnitPriceMods. Each rule tests
' the window's series ID (37 or 32), product type and configuration, nominal-size answer and glass
' answer. It then tests custom conditions that are computed through CustomCondition on first use
' and cached in CF_ fields on the window info. A rule that passes reads a width-based value from a
' named dimensional table. It either adds that value to "Base Price" or assigns it to "Insulated
' Glass Deduct", and logs the change through AddPricingHistory.
Imports WeltaRia.AVSAWrapping
Imports System.Runtime.InteropServices
Imports WeltaRia.CadData.Prism
Imports ZALDETIA.DataAccess
Imports WeltaRia.Glass
Imports WeltaRia.Units
Imports ZALDETIA.Interface

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' The loop runs i from 0 to iWindowCount - 1, so m_lUnitPriceMods, lWinInfos and lGaInfos must
    ''' each hold at least iWindowCount entries, and lWsInfos at least iWindowsetCount. A window
    ''' count of zero means the body never runs and no price mod is changed. Within one window the
    ''' items run in order. Each item starts by setting apply in both branches of its first If, so
    ''' no item inherits the outcome of the item before it.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S125(ByVal iWindowCount As Int32, ByVal iMullCount As Int32, ByVal iWindowsetCount As Int32, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        '##################################################################
        '#S125 WW/WO/KVW JAMB DEDUCTS & LATITUDE
        '##################################################################
        Dim prevValue2, outDim As Single
        Dim grille As GrilleAppInfo_PB8
        ' Holds the running result of the current item. Each test in an item's chain runs only
        ' while apply is still True. The first test that fails sets it False, so the remaining
        ' tests, including their CustomCondition calls, are skipped.
        Dim apply As Boolean
        ' Price-mod container of the current window. Every GetPriceModValue and SetPriceModValue
        ' below goes through it. It is also wrapped with m_iPriceBookID into the parameter of each
        ' CustomCondition call.
        Dim priceContainer As NonCS_Pricing.PriceModContainer
        ' Besides the answers read in the rule tests, this carries the lazy condition cache: each
        ' CF_X field holds a result, and the matching CFNotSet_X flag stays True until that result
        ' has been computed.
        Dim winInfo As WindowInfo_PB8
        ' Starts as Nothing and is reassigned only when a matching window set is found. For a
        ' window that belongs to no set, it keeps whatever value the previous window left in it.
        Dim windowSetInfo As WindowSetInfo_PB8 = Nothing

        ' One pass per window. Index i selects the same window in m_lUnitPriceMods, lWinInfos and
        ' lGaInfos, so these three arrays must be kept in the same order.
        For i As Int32 = 0 To iWindowCount - 1
            priceContainer = Me.m_lUnitPriceMods(i)
            ' Read once per iteration. The CF_ results cached on this local during the iteration
            ' are what all seven items share.
            winInfo = lWinInfos(i)
            grille = lGaInfos(i)
            ' Linear search of the first iWindowsetCount window sets for the one whose Windows
            ' collection contains this window's oWindow. Exit For keeps the first match when the
            ' window appears in more than one set.
            For k As Int32 = 0 To iWindowsetCount - 1
                If lWsInfos(k).windowSet.Windows.Contains(winInfo.oWindow) Then
                    windowSetInfo = lWsInfos(k)
                    Exit For
                End If
            Next
            'ITEM 1
            'Windquest SP - Add KVW Glaze Deduct to the Base Price
            'Mod Conditions:
            '1) IsSeries(Windquest-SP 37)
            '2) SizeOversized(Never)
            '3) IsImpact(Never)
            '4) IsLooseFrame()
            '5) IsSlidingDoor()
            '6) KVWPocketReplacement(Never)
            'or
            '1) IsSeries(Windquest-SP 37)
            '2) SizeOversized(Never)
            '3) Glass = Insulated
            '4) IsImpact(Never)
            '5) IsLooseSash()
            '6) IsSlidingDoor()
            '7) KVWPocketReplacement(Never)
            If winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                ' CustomCondition is called for IsImpact only while CFNotSet_IsImpact is still
                ' True, and the flag is cleared right after, so later items read CF_IsImpact
                ' instead of asking again. Every CF_ condition below uses the same flag-then-cache
                ' pattern. As a result, a condition is computed at most once per window in this
                ' pass, and only if some item actually reaches it.
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If

                ' First set of item 1 needs a non-impact unit. A True CF_IsImpact sets apply
                ' False, and the loose-frame, sliding-door and pocket tests of this set are
                ' skipped.
                apply = Not winInfo.CF_IsImpact
            Else
                ' A series other than 37, or an "Oversized" nominal size, rejects the first set
                ' without evaluating any custom condition. The second set below is still tried.
                apply = False
            End If
            If apply Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If

                ' This set needs a loose frame. The second set needs a loose sash instead and adds
                ' the insulated-glass test, so a loose-frame unit passes item 1 whatever its glass
                ' answer.
                apply = winInfo.CF_IsLooseFrame
            End If
            If apply Then
                If winInfo.CFNotSet_IsSlidingDoor Then
                    winInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' Both sets of item 1 need CF_IsSlidingDoor to be True. Once the first set has
                ' cached it, the second set reuses it without another call.
                apply = winInfo.CF_IsSlidingDoor
            End If
            If apply Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                ' A True KVWPocketReplacement result rejects the set, which is why the cached
                ' value is negated.
                apply = Not winInfo.CF_KVWPocketReplacement
            End If
            ' This alternative set is tried only when the first set failed. The two sets therefore
            ' act as an OR, and the deduct below is added at most once even if both would match.
            If Not apply Then
                ' The glass answer counts only when the glass question is visible: an "Insulated"
                ' answer on a hidden Q23_Glass_Glass question fails this test.
                If winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If

                    ' Like the first set, this set requires the unit to be non-impact. Because
                    ' IsImpact is cached, both sets judge the same value.
                    apply = Not winInfo.CF_IsImpact
                Else
                    apply = False
                End If
                If apply Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    ' Loose-sash path of item 1. A unit that is neither loose frame nor loose sash
                    ' fails both sets.
                    apply = winInfo.CF_IsLooseSash
                End If
                If apply Then
                    If winInfo.CFNotSet_IsSlidingDoor Then
                        winInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    apply = winInfo.CF_IsSlidingDoor
                End If
                If apply Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    apply = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Item 1 changes the price only when one of its two sets passed.
            If apply Then
                ' Reads the width-driven value of the "WindquestSPInsDeduct-NonImpact" table for
                ' the whole unit, using DimensionSets.Overall. CSng narrows the result to Single
                ' to fit prevValue2.
                prevValue2 = CSng(DimensionalLookup(priceContainer.ContainingUnit, Nothing, DimensionSets.Overall, False, Data.RoundFirst.Width, "WindquestSPInsDeduct-NonImpact", 0.0))

                ' outDim keeps the raw looked-up amount before prevValue2 becomes the running
                ' total, so the history entry can record both numbers.
                outDim = prevValue2
                ' Adds the looked-up value to whatever Base Price holds at this point. For
                ' example, a Base Price of 500 and a lookup of -35 give 465. Because the value is
                ' added as is, the price goes down only when the table returns a negative number.
                prevValue2 = prevValue2 + priceContainer.GetPriceModValue("Base Price")
                priceContainer.SetPriceModValue("Base Price", prevValue2)
                ' Logs the new Base Price total against window index i. "+" marks an additive
                ' change, outDim carries the raw amount, and -1 fills the sub-unit slots, as in
                ' every history call of this method.
                AddPricingHistory("Base Price", prevValue2, CSng(i), -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 87542, outDim, False)
            End If

            'ITEM 2
            'Sets the Insulated Glass Deduct for a Latitude KVW Window
            'Mod Conditions:
            '1) IsSeries(Latitude KVW 32.1)
            '2) ProdTypeEquals(Window)
            '3) SizeOversized(Never)
            '4) Glass = Insulated
            '5) IsLooseFrameOrSash(Never)
            '6) IsLooseGlass(Never)
            '7) KVWPocketReplacement(Never)
            If winInfo.iPType = WeltaRia.ProductTypes.Unit AndAlso winInfo.iSeriesID = 32 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                ' Item 2 gets here only for a non-Oversized, series-32 unit whose iPType is
                ' ProductTypes.Unit and whose glass answer is a visible "Insulated".
                ' IsLooseFrameOrSash has its own cache slot, separate from IsLooseFrame and
                ' IsLooseSash, so it costs its own CustomCondition call the first time an item
                ' reaches it.
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If

                ' Any True IsLooseFrameOrSash result rejects item 2.
                apply = Not winInfo.CF_IsLooseFrameOrSash
            Else
                apply = False
            End If
            If apply Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                ' A True IsLooseGlass result also rejects the item, which is why the value is
                ' negated.
                apply = Not winInfo.CF_IsLooseGlass
            End If
            If apply Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                ' All seven items test KVWPocketReplacement. After its first evaluation for a
                ' window, every later item reuses the cached answer.
                apply = Not winInfo.CF_KVWPocketReplacement
            End If
            If apply Then
                ' Reads the same "LatitudeDHInsDeduct" table that item 3 adds to Base Price. Here
                ' the value is stored in a price mod of its own instead of being added.
                prevValue2 = CSng(DimensionalLookup(priceContainer.ContainingUnit, Nothing, DimensionSets.Overall, False, Data.RoundFirst.Width, "LatitudeDHInsDeduct", 0.0))

                outDim = prevValue2
                ' This is an assignment, not an addition, so any earlier Insulated Glass Deduct
                ' value is replaced. Items 2, 4 and 6 all write this mod, but series 32 versus 37
                ' and IsImpact True versus False mean at most one of them applies to a given
                ' window.
                priceContainer.SetPriceModValue("Insulated Glass Deduct", prevValue2)
                ' "=" marks the history entry as an assignment. prevValue2 and outDim carry the
                ' same number here because nothing is added to it.
                AddPricingHistory("Insulated Glass Deduct", prevValue2, CSng(i), -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 87543, outDim, False)
            End If

            'ITEM 3
            'Add the Glaze deduct to the Base Price for a Latitude KVW Window
            'Mod Conditions:
            '1) IsSeries(Latitude KVW 32.1)
            '2) ProdTypeEquals(Window)
            '3) SizeOversized(Never)
            '4) IsLooseFrame()
            '5) KVWPocketReplacement(Never)
            'or
            '1) IsSeries(Latitude KVW 32.1)
            '2) ProdTypeEquals(Window)
            '3) SizeOversized(Never)
            '4) Glass = Insulated
            '5) IsLooseSash()
            '6) KVWPocketReplacement(Never)
            If winInfo.iPType = WeltaRia.ProductTypes.Unit AndAlso winInfo.iSeriesID = 32 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                ' First set of item 3: series 32, iPType Unit, not Oversized and a loose frame,
                ' with no glass test. The glass answer matters only in the loose-sash set below.
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If

                ' A unit that is not loose frame falls through to the loose-sash set instead of
                ' being rejected outright.
                apply = winInfo.CF_IsLooseFrame
            Else
                apply = False
            End If
            If apply Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                apply = Not winInfo.CF_KVWPocketReplacement
            End If
            ' This second set is reached only when the first set failed. Its KVWPocketReplacement
            ' test may already be answered from the cache filled by item 2 or by the first set.
            If Not apply Then
                ' For a loose-sash unit the glass must be a visible "Insulated" answer. A
                ' loose-frame unit has already passed above, whatever its glass.
                If winInfo.iPType = WeltaRia.ProductTypes.Unit AndAlso winInfo.iSeriesID = 32 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If

                    apply = winInfo.CF_IsLooseSash
                Else
                    apply = False
                End If
                If apply Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    apply = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Example: if Base Price is 1,200 and the lookup returns -60, Base Price becomes
            ' 1,140. The history entry then records 1,140 with outDim -60.
            If apply Then
                prevValue2 = CSng(DimensionalLookup(priceContainer.ContainingUnit, Nothing, DimensionSets.Overall, False, Data.RoundFirst.Width, "LatitudeDHInsDeduct", 0.0))

                outDim = prevValue2
                prevValue2 = prevValue2 + priceContainer.GetPriceModValue("Base Price")
                priceContainer.SetPriceModValue("Base Price", prevValue2)
                AddPricingHistory("Base Price", prevValue2, CSng(i), -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 87544, outDim, False)
            End If

            'ITEM 4
            'Sets the Impact Insulated Glass Deduct for a Windquest KVW Window
            'Mod Conditions:
            '1) IsSeries(Windquest-SP 37)
            '2) SizeOversized(Never)
            '3) Glass = Insulated
            '4) IsDoubleHung()
            '5) IsImpact()
            '6) IsLooseFrameOrSash(Never)
            '7) IsLooseGlass(Never)
            '8) KVWPocketReplacement(Never)
            If winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                ' Item 4 gets here for any series-37 unit that is not Oversized and has a visible
                ' "Insulated" glass answer. IsDoubleHung is tested first, so this item evaluates
                ' IsImpact only for double-hung units.
                If winInfo.CFNotSet_IsDoubleHung Then
                    winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsDoubleHung = False
                End If

                apply = winInfo.CF_IsDoubleHung
            Else
                apply = False
            End If
            If apply Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                ' This item needs an impact unit, while items 1, 6 and 7 need a non-impact one.
                ' Because all of them read the same cached CF_IsImpact, item 4 never applies to
                ' the same window as those three.
                apply = winInfo.CF_IsImpact
            End If
            If apply Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If

                ' A loose frame or sash rejects item 4, as it does item 2.
                apply = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If apply Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                apply = Not winInfo.CF_IsLooseGlass
            End If
            If apply Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                apply = Not winInfo.CF_KVWPocketReplacement
            End If
            If apply Then
                ' Reads the "WindquestDHInsDeduct-Impact" table, the same table that item 5 adds
                ' to Base Price.
                prevValue2 = CSng(DimensionalLookup(priceContainer.ContainingUnit, Nothing, DimensionSets.Overall, False, Data.RoundFirst.Width, "WindquestDHInsDeduct-Impact", 0.0))

                outDim = prevValue2
                ' Replaces any earlier Insulated Glass Deduct value. Item 2 (series 32) and item 6
                ' (non-impact) cannot also pass for this window.
                priceContainer.SetPriceModValue("Insulated Glass Deduct", prevValue2)
                AddPricingHistory("Insulated Glass Deduct", prevValue2, CSng(i), -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 87545, outDim, False)
            End If

            'ITEM 5
            'Add the Impact Glaze deduct to the Base Price for a Windquest KVW Window
            'Mod Conditions:
            '1) IsSeries(Windquest-SP 37)
            '2) SizeOversized(Never)
            '3) IsDoubleHung()
            '4) IsImpact()
            '5) IsLooseFrame()
            '6) KVWPocketReplacement(Never)
            'or
            '1) IsSeries(Windquest-SP 37)
            '2) SizeOversized(Never)
            '3) Glass = Insulated
            '4) IsDoubleHung()
            '5) IsImpact()
            '6) IsLooseSash()
            '7) KVWPocketReplacement(Never)
            If winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                ' First set of item 5: series 37, not Oversized, double-hung, impact and a loose
                ' frame, with no glass test. The IsDoubleHung and IsImpact results may already be
                ' cached by item 4 if its glass test passed.
                If winInfo.CFNotSet_IsDoubleHung Then
                    winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsDoubleHung = False
                End If

                apply = winInfo.CF_IsDoubleHung
            Else
                apply = False
            End If
            If apply Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                apply = winInfo.CF_IsImpact
            End If
            If apply Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If

                ' Without a loose frame, the unit can still pass through the loose-sash set below.
                apply = winInfo.CF_IsLooseFrame
            End If
            If apply Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                apply = Not winInfo.CF_KVWPocketReplacement
            End If
            ' The second set of item 5 replaces the loose-frame test with a loose sash plus a
            ' visible "Insulated" glass answer. It runs only when the first set failed.
            If Not apply Then
                If winInfo.iSeriesID = 37 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                    If winInfo.CFNotSet_IsDoubleHung Then
                        winInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHung = False
                    End If

                    apply = winInfo.CF_IsDoubleHung
                Else
                    apply = False
                End If
                If apply Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    apply = winInfo.CF_IsImpact
                End If
                If apply Then
                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    apply = winInfo.CF_IsLooseSash
                End If
                If apply Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    apply = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Items 1 and 5 both add a series-37 amount to Base Price. Item 1 needs a non-impact
            ' unit and item 5 an impact one, so at most one of them adds for a given window.
            If apply Then
                prevValue2 = CSng(DimensionalLookup(priceContainer.ContainingUnit, Nothing, DimensionSets.Overall, False, Data.RoundFirst.Width, "WindquestDHInsDeduct-Impact", 0.0))

                outDim = prevValue2
                ' The sum includes any amount items 1 and 3 already added to Base Price earlier in
                ' this iteration.
                prevValue2 = prevValue2 + priceContainer.GetPriceModValue("Base Price")
                priceContainer.SetPriceModValue("Base Price", prevValue2)
                AddPricingHistory("Base Price", prevValue2, CSng(i), -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 87546, outDim, False)
            End If

            'ITEM 6
            'Sets the Non-Impact Insulated Glass Deduct for a Windquest KVW Transom
            'Mod Conditions:
            '1) IsSeries(Windquest-SP 37)
            '2) ProdTypeEquals(Transom)
            '3) SubUnitProdTypeEquals(Unit, Window)
            '4) SizeOversized(Never)
            '5) Glass = Insulated
            '6) IsImpact(Never)
            '7) IsLooseFrameOrSash(Never)
            '8) IsLooseGlass(Never)
            '9) KVWPocketReplacement(Never)
            If winInfo.iPType = WeltaRia.ProductTypes.Window AndAlso winInfo.iBasePType = WeltaRia.ProductTypes.Window AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.Transom AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                ' First of three sets for item 6. All three share the chain: non-impact, not loose
                ' frame or sash, not loose glass, no pocket replacement, series 37, Transom
                ' configuration, not Oversized, and a visible "Insulated" glass answer. They
                ' differ only in the product-type pair, which here is iPType Window over an
                ' iBasePType of Window.
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If

                apply = Not winInfo.CF_IsImpact
            Else
                apply = False
            End If
            If apply Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If

                ' Negated for the same reason as in item 2: a loose frame or sash rejects the set.
                apply = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If apply Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                apply = Not winInfo.CF_IsLooseGlass
            End If
            If apply Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                apply = Not winInfo.CF_KVWPocketReplacement
            End If
            ' This second set is tried only if the first set failed, and it checks iPType Window
            ' over an iBasePType of Door. Conditions already cached by the first set cost no
            ' further CustomCondition calls.
            If Not apply Then
                If winInfo.iPType = WeltaRia.ProductTypes.Window AndAlso winInfo.iBasePType = WeltaRia.ProductTypes.Door AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.Transom AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If

                    apply = Not winInfo.CF_IsImpact
                Else
                    apply = False
                End If
                If apply Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If

                    apply = Not winInfo.CF_IsLooseFrameOrSash
                End If
                If apply Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    apply = Not winInfo.CF_IsLooseGlass
                End If
                If apply Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    apply = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third set: iPType Transom over an iBasePType of Window. A window whose type pair
            ' matches none of the three sets, such as an iPType of Door, never passes item 6.
            If Not apply Then
                If winInfo.iPType = WeltaRia.ProductTypes.Transom AndAlso winInfo.iBasePType = WeltaRia.ProductTypes.Window AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.Transom AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If

                    apply = Not winInfo.CF_IsImpact
                Else
                    apply = False
                End If
                If apply Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If

                    apply = Not winInfo.CF_IsLooseFrameOrSash
                End If
                If apply Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    apply = Not winInfo.CF_IsLooseGlass
                End If
                If apply Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    apply = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' The three sets are chained with If Not apply, so the first one that matches decides,
            ' and the deduct is assigned once.
            If apply Then
                prevValue2 = CSng(DimensionalLookup(priceContainer.ContainingUnit, Nothing, DimensionSets.Overall, False, Data.RoundFirst.Width, "WindquestTransomInsDeduct-NonImpact", 0.0))

                outDim = prevValue2
                ' Replaces any earlier Insulated Glass Deduct value. Items 2 and 4 cannot also
                ' pass for this window because of the series and impact tests.
                priceContainer.SetPriceModValue("Insulated Glass Deduct", prevValue2)
                AddPricingHistory("Insulated Glass Deduct", prevValue2, CSng(i), -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 87547, outDim, False)
            End If

            'ITEM 7
            'Add the Non-Impact Glaze deduct to the Base Price for a Windquest KVW Transom
            'Mod Conditions:
            '1) IsSeries(Windquest-SP 37)
            '2) ProdTypeEquals(Transom)
            '3) SubUnitProdTypeEquals(Unit, Window)
            '4) SizeOversized(Never)
            '5) IsImpact(Never)
            '6) IsLooseFrame()
            '7) KVWPocketReplacement(Never)
            'or
            '1) IsSeries(Windquest-SP 37)
            '2) ProdTypeEquals(Transom)
            '3) SubUnitProdTypeEquals(Unit, Window)
            '4) SizeOversized(Never)
            '5) Glass = No Glass
            '6) IsImpact(Never)
            '7) KVWPocketReplacement(Never)
            If winInfo.iPType = WeltaRia.ProductTypes.Window AndAlso winInfo.iBasePType = WeltaRia.ProductTypes.Window AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.Transom AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                ' Item 7 tries six sets in turn. The first three use the item-6 type pairs
                ' (Window/Window, Window/Door, Transom/Window) with a loose frame and no glass
                ' test. The last three repeat those pairs with a visible "No Glass" answer in
                ' place of the loose frame.
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If

                apply = Not winInfo.CF_IsImpact
            Else
                apply = False
            End If
            If apply Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If

                ' The first three sets need a loose frame. A unit without one can still pass
                ' through a "No Glass" set further down.
                apply = winInfo.CF_IsLooseFrame
            End If
            If apply Then
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                apply = Not winInfo.CF_KVWPocketReplacement
            End If
            ' Same tests as the set above, but with an iBasePType of Door. The IsImpact,
            ' IsLooseFrame and KVWPocketReplacement results are already cached if the first set
            ' reached them.
            If Not apply Then
                If winInfo.iPType = WeltaRia.ProductTypes.Window AndAlso winInfo.iBasePType = WeltaRia.ProductTypes.Door AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.Transom AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If

                    apply = Not winInfo.CF_IsImpact
                Else
                    apply = False
                End If
                If apply Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If

                    apply = winInfo.CF_IsLooseFrame
                End If
                If apply Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    apply = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third loose-frame set: iPType Transom over a Window base.
            If Not apply Then
                If winInfo.iPType = WeltaRia.ProductTypes.Transom AndAlso winInfo.iBasePType = WeltaRia.ProductTypes.Window AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.Transom AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If

                    apply = Not winInfo.CF_IsImpact
                Else
                    apply = False
                End If
                If apply Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If

                    apply = winInfo.CF_IsLooseFrame
                End If
                If apply Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    apply = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' First "No Glass" set. It has no loose-frame test, but the glass question must be
            ' visible with the answer "No Glass". So an "Insulated" unit without a loose frame can
            ' never pass item 7.
            If Not apply Then
                If winInfo.iPType = WeltaRia.ProductTypes.Window AndAlso winInfo.iBasePType = WeltaRia.ProductTypes.Window AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.Transom AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If

                    apply = Not winInfo.CF_IsImpact
                Else
                    apply = False
                End If
                If apply Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    apply = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' "No Glass" set for a Window over a Door base.
            If Not apply Then
                If winInfo.iPType = WeltaRia.ProductTypes.Window AndAlso winInfo.iBasePType = WeltaRia.ProductTypes.Door AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.Transom AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If

                    apply = Not winInfo.CF_IsImpact
                Else
                    apply = False
                End If
                If apply Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    apply = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' "No Glass" set for a Transom over a Window base. This is the last set item 7 tries,
            ' so failing it leaves apply False and Base Price unchanged.
            If Not apply Then
                If winInfo.iPType = WeltaRia.ProductTypes.Transom AndAlso winInfo.iBasePType = WeltaRia.ProductTypes.Window AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.Transom AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso winInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(winInfo.Q23_Glass_Glass) Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = CustomCondition("IsImpact", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If

                    apply = Not winInfo.CF_IsImpact
                Else
                    apply = False
                End If
                If apply Then
                    If winInfo.CFNotSet_KVWPocketReplacement Then
                        winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(priceContainer, m_iPriceBookID))
                        winInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    apply = Not winInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Item 7 reads the same "WindquestTransomInsDeduct-NonImpact" table that item 6
            ' assigns to Insulated Glass Deduct, but adds the value to Base Price instead.
            If apply Then
                prevValue2 = CSng(DimensionalLookup(priceContainer.ContainingUnit, Nothing, DimensionSets.Overall, False, Data.RoundFirst.Width, "WindquestTransomInsDeduct-NonImpact", 0.0))

                outDim = prevValue2
                ' Example: with a Base Price of 800 and a lookup of 25, the new Base Price is 825.
                ' Any amount item 1 added for this window is already part of the 800.
                prevValue2 = prevValue2 + priceContainer.GetPriceModValue("Base Price")
                priceContainer.SetPriceModValue("Base Price", prevValue2)
                ' Logs the new total with "+", keeping the raw table amount in outDim.
                AddPricingHistory("Base Price", prevValue2, CSng(i), -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 87548, outDim, False)
            End If
        Next
    End Sub
End Class
