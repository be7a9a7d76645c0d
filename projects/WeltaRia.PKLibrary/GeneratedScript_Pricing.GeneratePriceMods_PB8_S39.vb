' Applies an oversized-unit charge to each window in a pricing run, then records the resulting
' base price for series 32 units. For each window position it takes that unit's price mod
' container and window info, then tries twelve alternative condition chains in order. The first
' chain that passes adds the Square Foot mod to Base Price, rounds the sum to one decimal and logs
' a history entry. A separate series 32 check then copies Base Price into another price mod, so it
' has to run after the charge. Custom condition results are cached on the WindowInfo_PB8 objects
' through paired CF_ and CFNotSet_ members, so the order of the checks decides which conditions
' are ever evaluated.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.math

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "Generated Price Mods Method"
    ''' <summary>
    ''' For each window, adds the Square Foot price mod to Base Price when the unit is oversized and
    ''' matches one of the product alternatives below. Then, for series 32 units, it stores the
    ''' resulting base price as "Temp Base Price w\o Special Charges". Custom condition results are
    ''' cached on each WindowInfo_PB8, so they stay set for any later code that reads the same
    ''' objects.
    ''' </summary>
    <JitInPKCachingAttribute()>
    Private Sub GeneratePriceMods_PB8_S39(ByVal iWindowCount As Integer, _
                                    ByVal iMullCount As Integer, _
                                    ByVal iWindowsetCount As Integer, _
                                    ByVal oWrap As AVSAWrapping, _
                                    ByVal wrapProps As WrapInfo_PB8, _
                                    ByVal lWsInfos As WindowSetInfo_PB8(), _
                                    ByVal lMullInfos As MullInfo_PB8(), _
                                    ByVal lWinInfos As WindowInfo_PB8(), _
                                    ByVal lGaInfos As GrilleAppInfo_PB8(), _
                                    ByVal lGlassInfos As GlassInfo_PB8()(), _
                                    ByVal lSlabInfos As SlabInfo_PB8()(), _
                                    ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())

        'Local vars
        Dim lCurrentPriceMods As PriceModContainer
        ' Refers to the window info for the current position. Every condition below reads its
        ' answers from this object and writes its cached custom condition results back into it.
        Dim oWindowInfo As WindowInfo_PB8
        Dim oGaInfo As GrilleAppInfo_PB8
        ' A single flag carries the running result of every chain. Each step runs only while the
        ' flag is True, and each alternative starts only while it is False. Its value after the
        ' last alternative therefore says whether any alternative matched.
        Dim bCondition As Boolean
        'declare your variables
        Dim fSqFt, fTemp As Single

        ' Holds the window set found for the current window by the search at the top of the loop
        ' body.
        Dim oWindowSetInfo As WindowSetInfo_PB8

        ' iWindowset is reused for every window, and the inner search restarts at index zero each
        ' time.
        Dim iWindow, iWindowset As Integer

        ' This is cleared only here, before the outer loop. When no window set contains a window,
        ' the set found for an earlier window stays assigned.
        oWindowSetInfo = Nothing


        ' lWinInfos, lGaInfos and m_lUnitPriceMods are read by the same window position, so each
        ' needs at least iWindowCount entries. A count of zero leaves every price unchanged.
        For iWindow = 0 To iWindowCount - 1
            ' Fetches this unit's price mod container by window position. The same container is
            ' passed to every CustomCondition call for this window, and its Base Price is read and
            ' updated below. Conditions evaluated inside the oversized alternatives therefore
            ' receive the container before the square-foot charge is added.
            lCurrentPriceMods = m_lUnitPriceMods.Item(iWindow)

            oWindowInfo = lWinInfos(iWindow)
            oGaInfo = lGaInfos(iWindow)
            'Generated price mods

            'Begin formula ModName: Base Price
            For iWindowset = 0 To iWindowsetCount - 1
                ' Only the first window set that contains the window is kept.
                If lWsInfos(iWindowset).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(iWindowset)
                    ' Exit For stops the scan at the first match. Without it, a later set that
                    ' also contains the window would overwrite the assignment.
                    Exit For
                End If
            Next

            ' Each alternative is a chain of checks that stops at the first failure. Custom
            ' conditions further down a chain are evaluated only when the earlier checks passed,
            ' so reordering the checks changes which conditions get evaluated and cached.
            bCondition = oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            ' When the size answer is anything other than the exact string "Oversized", every step
            ' of this chain is skipped. bCondition stays False, which passes control to the next
            ' alternative.
            If bCondition Then
                ' A True NotSet flag means this condition has not yet been evaluated for this
                ' window info. That includes any earlier call to this method that received the
                ' same objects.
                If oWindowInfo.CFNotSet_IsCasementAwningPicture Then
                    ' The result is stored on the window info and the NotSet flag is cleared. Each
                    ' custom condition is therefore evaluated at most once per window info, and
                    ' later alternatives reuse the stored value. That value reflects the price
                    ' mods passed in at first evaluation; the Base Price change further down does
                    ' not re-run it.
                    oWindowInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                    ' The flag is cleared only after the result has been assigned. If
                    ' CustomCondition throws, the flag stays True and the condition is attempted
                    ' again the next time a chain reaches it.
                    oWindowInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                ' bCondition takes the cached value whether it was computed just now or earlier,
                ' so the outcome is the same either way.
                bCondition = oWindowInfo.CF_IsCasementAwningPicture
            End If
            If bCondition Then
                ' Loose glass is a step in every alternative and in the series 32 check at the
                ' end. Once evaluated here, it is read from the cache everywhere else.
                If oWindowInfo.CFNotSet_IsLooseGlass Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' The chain continues only when the unit is not loose glass. A True result ends
                ' this alternative.
                bCondition = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsRectangle Then
                    oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsRectangle = False
                End If
                bCondition = oWindowInfo.CF_IsRectangle
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = oWindowInfo.CF_IsVinyl
            End If
            If bCondition Then
                ' Pocket replacement is the last step of every alternative and must be False for a
                ' match. An oversized unit that passes every other step is still excluded when
                ' KVWPocketReplacement is True.
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bCondition = Not oWindowInfo.CF_KVWPocketReplacement
            End If

            ' The alternatives form an OR: each is tried only when every earlier one failed.
            ' bCondition is rebuilt from the size answer at the start, so the failed result of the
            ' previous alternative is discarded.
            If Not bCondition Then
                bCondition = oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    ' Example: an oversized window whose IsCasementAwningPicture result was False
                    ' failed the first alternative after a single evaluation. Here
                    ' IsCasementAwningTransom is evaluated. If it is True, loose glass False,
                    ' rectangle True, vinyl True and pocket replacement False, bCondition ends
                    ' True and every later alternative is skipped.
                    If oWindowInfo.CFNotSet_IsCasementAwningTransom Then
                        oWindowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = oWindowInfo.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    ' If the first alternative got this far, the loose glass result is already
                    ' cached and is reused without another CustomCondition call.
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsRectangle Then
                        oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = oWindowInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            ' Reached only when both casement-awning alternatives have failed.
            If Not bCondition Then
                bCondition = oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    ' The unit type comes first, followed by the loose glass, rectangle, vinyl and
                    ' pocket replacement steps, in the same order as the two chains above.
                    If oWindowInfo.CFNotSet_IsDoubleHungStudio Then
                        oWindowInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bCondition = oWindowInfo.CF_IsDoubleHungStudio
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsRectangle Then
                        oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = oWindowInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            If Not bCondition Then
                bCondition = oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    ' Loose glass is tested before any unit type here. An oversized loose glass
                    ' unit therefore fails this chain without IsSingleHungStudio ever being
                    ' evaluated.
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsRectangle Then
                        oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = oWindowInfo.CF_IsRectangle
                End If
                ' Here the unit type is checked after loose glass and rectangle, so those two
                ' conditions are evaluated before IsSingleHungStudio.
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsSingleHungStudio Then
                        oWindowInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bCondition = oWindowInfo.CF_IsSingleHungStudio
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            If Not bCondition Then
                bCondition = oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    ' This has the same shape as the double hung studio chain, with
                    ' IsDoubleHungTransom as the unit-type step.
                    If oWindowInfo.CFNotSet_IsDoubleHungTransom Then
                        oWindowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = oWindowInfo.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsRectangle Then
                        oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = oWindowInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            If Not bCondition Then
                bCondition = oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    ' Like the single hung studio chain, this one places loose glass and rectangle
                    ' ahead of the unit-type step, IsSingleHungTransom.
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsRectangle Then
                        oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = oWindowInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsSingleHungTransom Then
                        oWindowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = oWindowInfo.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            If Not bCondition Then
                bCondition = oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsRectangle Then
                        oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = oWindowInfo.CF_IsRectangle
                End If
                If bCondition Then
                    ' IsSwingingDoorTransom is evaluated only for oversized units that are not
                    ' loose glass and are rectangular. Otherwise its NotSet flag stays True for
                    ' later chains.
                    If oWindowInfo.CFNotSet_IsSwingingDoorTransom Then
                        oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = oWindowInfo.CF_IsSwingingDoorTransom
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            If Not bCondition Then
                bCondition = oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    ' This alternative requires Is4500 to be false, in addition to the sliding
                    ' door transom check.
                    If oWindowInfo.CFNotSet_Is4500 Then
                        ' Is4500 is the first custom condition in this chain. It may therefore be
                        ' evaluated and cached for an oversized window even when the chain later
                        ' fails on loose glass or on the unit type.
                        oWindowInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_Is4500 = False
                    End If
                    bCondition = Not oWindowInfo.CF_Is4500
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsRectangle Then
                        oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = oWindowInfo.CF_IsRectangle
                End If
                If bCondition Then
                    ' IsSlidingDoorTransom comes after loose glass and rectangle. It is reached
                    ' only by oversized rectangular units that are neither 4500 nor loose glass.
                    If oWindowInfo.CFNotSet_IsSlidingDoorTransom Then
                        oWindowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = oWindowInfo.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            If Not bCondition Then
                ' AndAlso short-circuits, so IsVisible is called only for series 32 units whose
                ' hinging answer is "S". The answer counts only while its question is visible.
                ' Vinyl is not required in this alternative or the next.
                bCondition = oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(oWindowInfo.Q20_Unit_Hinging)
                ' The size check is folded into the same AndAlso chain. A unit that is not series
                ' 32, or whose hinging answer is not "S", stops before the size answer is
                ' compared.
                bCondition = bCondition AndAlso oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    ' IsAwning is reached only after the series, hinging, visibility and size
                    ' gates have all passed.
                    If oWindowInfo.CFNotSet_IsAwning Then
                        oWindowInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsAwning = False
                    End If
                    bCondition = oWindowInfo.CF_IsAwning
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsRectangle Then
                        oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = oWindowInfo.CF_IsRectangle
                End If
                If bCondition Then
                    ' Vinyl is absent here, so pocket replacement follows rectangle directly.
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            If Not bCondition Then
                ' This uses the same gate as the awning alternative, so cached loose glass and
                ' rectangle results from it may be reused here.
                bCondition = oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(oWindowInfo.Q20_Unit_Hinging)
                bCondition = bCondition AndAlso oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsCasement Then
                        ' IsCasement is evaluated only when the awning alternative failed, even
                        ' though both share the same gate. An awning match skips this chain
                        ' entirely.
                        oWindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsCasement = False
                    End If
                    bCondition = oWindowInfo.CF_IsCasement
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsRectangle Then
                        oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = oWindowInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            If Not bCondition Then
                ' The frame width must be strictly greater than 36, so a width of exactly 36 does
                ' not qualify, and the free width field must be visible. Neither rectangle nor
                ' vinyl is required in this alternative.
                bCondition = oWindowInfo.iPType = ProductTypes.PK AndAlso oWindowInfo.iSeriesID = 32 AndAlso oWindowInfo.DV19_FrameWidthValue > 36 AndAlso IsVisible(oWindowInfo.D19_FrameWidthFree)
                ' Example: a PK series 32 unit with a visible frame width of 36.5 passes the first
                ' line. This line then requires the hinging answer "S" with its question visible,
                ' and IsVisible on that question is called only when the first line held.
                bCondition = bCondition AndAlso oWindowInfo.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(oWindowInfo.Q20_Unit_Hinging)
                bCondition = bCondition AndAlso oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    ' The bay chain has three steps: unit type, loose glass and pocket
                    ' replacement.
                    If oWindowInfo.CFNotSet_IsCasementBay Then
                        oWindowInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsCasementBay = False
                    End If
                    bCondition = oWindowInfo.CF_IsCasementBay
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            ' Reached only when all eleven earlier alternatives have failed.
            If Not bCondition Then
                bCondition = oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
                If bCondition Then
                    ' The steps and their order match the earlier swinging door transom chain.
                    ' Conditions that chain already reached are read from the cache rather than
                    ' evaluated again.
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsRectangle Then
                        oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = oWindowInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsSwingingDoorTransom Then
                        oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = oWindowInfo.CF_IsSwingingDoorTransom
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If

            ' bCondition is true here if any alternative matched. The charge is added once even if
            ' several would have matched, since later alternatives are skipped after the first
            ' match.
            If bCondition Then
                ' Example: Square Foot 40.5 and Base Price 300 give 340.5 before rounding. fSqFt
                ' keeps the added amount for the history entry.
                fTemp = lCurrentPriceMods.GetPriceModValue("Square Foot")
                fSqFt = fTemp
                ' Both amounts come from this unit's own container, so the charge depends only on
                ' the current window's price mods.
                fTemp = fTemp + lCurrentPriceMods.GetPriceModValue("Base Price")
                ' The sum is rounded to one decimal place before it is stored, so the stored Base
                ' Price and the value logged to history are the same rounded number.
                fTemp = Round(fTemp, 1, RoundingDirections.Normal)
                ' Overwrites Base Price in place. The series 32 block below, and any later reader
                ' of this container, see the increased value.
                lCurrentPriceMods.SetPriceModValue("Base Price", fTemp)
                ' The history records the square-foot amount as the "+" operand and the new base
                ' price as the result.
                AddPricingHistory("Base Price", fTemp, iWindow, -1, -1, -1, "+", 87995, fSqFt, False)
            End If

            ' This check does not depend on the oversized result above: bCondition is reassigned,
            ' not combined. It applies to every series 32 unit for which IsDoubleHungBay and
            ' IsLooseGlass are both false.
            bCondition = oWindowInfo.iSeriesID = 32
            ' Only series 32 units reach the custom conditions in this block. For other series
            ' nothing is stored and no history entry is added.
            If bCondition Then
                ' IsDoubleHungBay may be evaluated here for the first time, after Base Price has
                ' already been raised above. Its parameter therefore receives the updated
                ' container, unlike the conditions cached by the alternatives.
                If oWindowInfo.CFNotSet_IsDoubleHungBay Then
                    oWindowInfo.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsDoubleHungBay = False
                End If
                bCondition = Not oWindowInfo.CF_IsDoubleHungBay
            End If
            If bCondition Then
                ' If any oversized alternative reached the loose glass step, the cached result is
                ' read here. Otherwise the condition is evaluated now, after the Base Price
                ' update.
                If oWindowInfo.CFNotSet_IsLooseGlass Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lCurrentPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                ' This reads Base Price after the oversized adjustment, so the stored value
                ' includes the square-foot charge when that branch applied. Moving this block
                ' above it would change the stored value.
                fTemp = lCurrentPriceMods.GetPriceModValue("Base Price")
                fSqFt = fTemp
                ' VB strings have no escape sequences, so the key holds a literal backslash. It
                ' must match this name exactly wherever it is read.
                lCurrentPriceMods.SetPriceModValue("Temp Base Price w\o Special Charges", fTemp)
                ' fSqFt holds the copied base price here, not a square-foot amount, so the history
                ' entry records the assigned value as its "=" operand.
                AddPricingHistory("Temp Base Price w\o Special Charges", fTemp, iWindow, -1, -1, -1, "=", 87996, fSqFt, True)
            End If
        Next
    End Sub

#End Region

End Class
