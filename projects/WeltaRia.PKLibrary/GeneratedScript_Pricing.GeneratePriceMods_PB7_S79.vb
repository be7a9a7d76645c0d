' Computes per-window price modifiers for one price book. For each window it tests configuration
' answers against fixed strings and, when a rule matches, writes a named modifier into that
' window's unit container or into its glass and spandrel subunit containers. Each rule builds one
' Boolean, bSkip, through chained If blocks, and it ends True exactly when the modifier must be
' written. The amount then comes from a named CustomValue call and is logged through
' AddPricingHistory. Named CustomCondition results are cached on the window, glass and slab info
' objects in paired CF_ and CFNotSet_ fields, so later rules reuse a condition rather than
' evaluate it again. The caller must pass m_lUnitPriceMods and the info arrays in step, with one
' entry per window and, for subunits, one per container in the same order.
Imports System
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports Microsoft.Win32

Imports WeltaRia.Enums
Imports WeltaRia.Interface
Imports WeltaRia.Collections
Imports WeltaRia.DataAccess


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Rules run in a fixed order: Impact, Secure Glaze, Lami Glass per glass, Fire Rated, Impact
    ''' Raised Panel per spandrel, Unit Package, then Sill. Each rule writes a differently named
    ''' modifier, so reordering changes two things: which rule first fills a shared condition cache,
    ''' and the order of history entries.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S79(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())
        ' Holds the amount that is stored with SetPriceModValue and logged. For Secure Glaze it is
        ' the rounded amount; for every other rule it is the raw CustomValue result.
        Dim dTempPrice As Single
        ' Holds the amount before any rounding and is passed to AddPricingHistory next to
        ' dTempPrice. Only Secure Glaze makes the two differ, so the history shows both the stored
        ' value and its source.
        Dim dReturnPrice As Single
        ' Set to the first window set whose Windows collection contains the current window. It is
        ' not cleared between windows, so a window found in no set leaves the previous value in
        ' place.
        Dim oWs As WindowSetInfo_PB7 = Nothing
        Dim oPMC As PriceModContainer
        Dim oGa As GrilleAppInfo_PB7
        Dim bSkip As Boolean
        ' The unit-level container of the current window. Unit rules pass it to CustomCondition
        ' and CustomValue and write their modifiers into it. Its lSubUnits lists set how many
        ' glass and spandrel passes run.
        Dim oUpmc As PriceModContainer
        Dim oWi As WindowInfo_PB7

        ' iWin indexes m_lUnitPriceMods, lWinInfos, lGaInfos, lGlassInfos and lSlabInfos together.
        ' Each of them needs at least iWindowCount entries in the same window order, or the
        ' lookups below go out of range.
        For iWin As Integer = 0 To iWindowCount - 1
            oUpmc = m_lUnitPriceMods(iWin)
            oWi = lWinInfos(iWin)
            oGa = lGaInfos(iWin)
            ' Linear search over the window sets. Exit For keeps the first matching set if a
            ' window appears in more than one.
            For iWs As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWs).windowSet.Windows.Contains(oWi.oWindow) Then
                    oWs = lWsInfos(iWs)
                    Exit For
                End If
            Next iWs
            '##SUB="Price Modifiers Script"
            '*** Unit Level Price Modifiers ***

            'Impact
            bSkip = oWi.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 3" AndAlso Me.IsVisible(oWi.Q26_Performance_Performance)
            ' Each alternative tests the answer first and checks visibility through AndAlso, so
            ' IsVisible runs only on a matching answer. Each side condition must then be False.
            ' Example: answer "Impact Missile D - Zone 3", visible, not component parts, but
            ' vinyl, leaves bSkip False.
            If bSkip Then
                ' Lazy cache: CustomCondition runs only while CFNotSet_IsComponentParts is still
                ' True. After the result is stored the flag is cleared, so every later check for
                ' this window reads CF_IsComponentParts instead of calling again.
                If oWi.CFNotSet_IsComponentParts Then
                    oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                    oWi.CFNotSet_IsComponentParts = False
                End If
                bSkip = Not oWi.CF_IsComponentParts
            End If
            ' This second condition is evaluated only if the answer matched and the window is not
            ' component parts. A window that fails earlier never runs the IsVinyl custom condition
            ' here.
            If bSkip Then
                If oWi.CFNotSet_IsVinyl Then
                    oWi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                    oWi.CFNotSet_IsVinyl = False
                End If
                bSkip = Not oWi.CF_IsVinyl
            End If
            ' The next alternative runs only while bSkip is still False. The answer can equal only
            ' one string, so at most one alternative passes its answer test. If an earlier answer
            ' matched but a side condition failed, later alternatives fail on the answer
            ' comparison. The whole chain therefore means: answer is one of six values, visible,
            ' not component parts and not vinyl.
            If Not bSkip Then
                bSkip = oWi.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 3 - Not Rated" AndAlso Me.IsVisible(oWi.Q26_Performance_Performance)
                If bSkip Then
                    If oWi.CFNotSet_IsComponentParts Then
                        oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsComponentParts = False
                    End If
                    bSkip = Not oWi.CF_IsComponentParts
                End If
                If bSkip Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    bSkip = Not oWi.CF_IsVinyl
                End If
            End If
            ' Same shape as the alternatives before it. Once one alternative has set bSkip True,
            ' this block and all later ones are passed over, so the cache calls inside them do not
            ' run.
            If Not bSkip Then
                bSkip = oWi.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso Me.IsVisible(oWi.Q26_Performance_Performance)
                If bSkip Then
                    If oWi.CFNotSet_IsComponentParts Then
                        oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsComponentParts = False
                    End If
                    bSkip = Not oWi.CF_IsComponentParts
                End If
                If bSkip Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    bSkip = Not oWi.CF_IsVinyl
                End If
            End If
            If Not bSkip Then
                bSkip = oWi.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Dade County" AndAlso Me.IsVisible(oWi.Q26_Performance_Performance)
                If bSkip Then
                    If oWi.CFNotSet_IsComponentParts Then
                        oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsComponentParts = False
                    End If
                    bSkip = Not oWi.CF_IsComponentParts
                End If
                If bSkip Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    bSkip = Not oWi.CF_IsVinyl
                End If
            End If
            If Not bSkip Then
                bSkip = oWi.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso Me.IsVisible(oWi.Q26_Performance_Performance)
                If bSkip Then
                    If oWi.CFNotSet_IsComponentParts Then
                        oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsComponentParts = False
                    End If
                    bSkip = Not oWi.CF_IsComponentParts
                End If
                If bSkip Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    bSkip = Not oWi.CF_IsVinyl
                End If
            End If
            If Not bSkip Then
                bSkip = oWi.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso Me.IsVisible(oWi.Q26_Performance_Performance)
                If bSkip Then
                    If oWi.CFNotSet_IsComponentParts Then
                        oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsComponentParts = False
                    End If
                    bSkip = Not oWi.CF_IsComponentParts
                End If
                If bSkip Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    bSkip = Not oWi.CF_IsVinyl
                End If
            End If
            If Not bSkip Then
                bSkip = oWi.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso Me.IsVisible(oWi.Q26_Performance_Performance)
                If bSkip Then
                    If oWi.CFNotSet_IsComponentParts Then
                        oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsComponentParts = False
                    End If
                    bSkip = Not oWi.CF_IsComponentParts
                End If
                If bSkip Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    bSkip = Not oWi.CF_IsVinyl
                End If
            End If
            ' Reached with bSkip True only when one alternative and both side conditions passed.
            ' Otherwise this rule leaves the Impact modifier of the container untouched.
            If bSkip Then
                ' The amount is computed by the ReturnImpactPrice custom value for this window's
                ' unit container and the current price book ID.
                dTempPrice = Me.CustomValue("ReturnImpactPrice", New NonCS_Pricing.CustomPricingValueParam(oUpmc, m_iPriceBookID))
                dReturnPrice = dTempPrice
                oUpmc.SetPriceModValue("Impact", dTempPrice)
                ' The -1 arguments sit in the subunit index and subunit type slots, which the
                ' glass and spandrel records fill with their loop index and SubUnitTypes value.
                ' 85190 is a fixed constant that differs for each rule in this routine.
                Me.AddPricingHistory("Impact", dTempPrice, iWin, -1, -1, -1, "=", 85190, dReturnPrice, False)
            End If

            'Secure Glazed
            bSkip = oWi.QV92_Glass_GlazingBeadAnswer = "Secure Glazed - Beveled" AndAlso Me.IsVisible(oWi.Q92_Glass_GlazingBead)
            ' Same gating as Impact, applied to the glazing bead answer with three Secure Glazed
            ' values. If the Impact rule already evaluated IsComponentParts or IsVinyl for this
            ' window, the cached results are reused here.
            If bSkip Then
                If oWi.CFNotSet_IsComponentParts Then
                    oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                    oWi.CFNotSet_IsComponentParts = False
                End If
                bSkip = Not oWi.CF_IsComponentParts
            End If
            If bSkip Then
                If oWi.CFNotSet_IsVinyl Then
                    oWi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                    oWi.CFNotSet_IsVinyl = False
                End If
                bSkip = Not oWi.CF_IsVinyl
            End If
            ' Reached only if the Beveled alternative did not end True. The Square (S4S) block
            ' below follows the same rule.
            If Not bSkip Then
                bSkip = oWi.QV92_Glass_GlazingBeadAnswer = "Secure Glazed - Ovolo" AndAlso Me.IsVisible(oWi.Q92_Glass_GlazingBead)
                If bSkip Then
                    If oWi.CFNotSet_IsComponentParts Then
                        oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsComponentParts = False
                    End If
                    bSkip = Not oWi.CF_IsComponentParts
                End If
                If bSkip Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    bSkip = Not oWi.CF_IsVinyl
                End If
            End If
            If Not bSkip Then
                bSkip = oWi.QV92_Glass_GlazingBeadAnswer = "Secure Glazed - Square (S4S)" AndAlso Me.IsVisible(oWi.Q92_Glass_GlazingBead)
                If bSkip Then
                    If oWi.CFNotSet_IsComponentParts Then
                        oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsComponentParts = False
                    End If
                    bSkip = Not oWi.CF_IsComponentParts
                End If
                If bSkip Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    bSkip = Not oWi.CF_IsVinyl
                End If
            End If
            ' Secure Glaze draws on the same ReturnImpactPrice custom value as the Impact rule and
            ' scales it, instead of using a custom value of its own.
            If bSkip Then
                dTempPrice = Me.CustomValue("ReturnImpactPrice", New NonCS_Pricing.CustomPricingValueParam(oUpmc, m_iPriceBookID))
                ' Halves the impact amount. Example: a custom value of 12.34 gives 6.17.
                dTempPrice = dTempPrice * 0.5
                dReturnPrice = dTempPrice
                ' Only dTempPrice goes through Me.Round with step 0.05 and direction Up.
                ' dReturnPrice was captured before this line, so the history keeps the unrounded
                ' half next to the stored value.
                dTempPrice = Me.Round(dTempPrice, 0.05, RoundingDirections.Up)
                oUpmc.SetPriceModValue("Secure Glaze", dTempPrice)
                Me.AddPricingHistory("Secure Glaze", dTempPrice, iWin, -1, -1, -1, "=", 85191, dReturnPrice, False)
            End If

            '***   Subunit specific Price Modifiers   ***
            For iGlass As Integer = 0 To oUpmc.lSubUnits(WeltaRia.SubUnitTypes.GLASS).Count - 1
                ' oPMC is the glass subunit container at position iGlass. The loop count comes
                ' from the container, not from lGlassInfos, so lGlassInfos(iWin) must have at
                ' least that many entries in matching order.
                oPMC = oUpmc.lSubUnits(WeltaRia.SubUnitTypes.GLASS).Item(iGlass)
                ' oGi is declared inside the loop, so each glass pass binds its own info object
                ' and its own condition caches.
                Dim oGi As GlassInfo_PB7 = lGlassInfos(iWin)(iGlass)
                '##SUB="Lami Glass Script"
                'Price Set for Glass with performance = Impact 3
                bSkip = oGi.QV91_Performance_PerformanceAnswer = "Impact Missile D - Zone 3" AndAlso Me.IsVisible(oGi.Q91_Performance_Performance)
                ' Glass rules test the glass's own performance question. They require both IsVinyl
                ' and RunNewGlass to be False, each evaluated against the glass container oPMC.
                ' The results are cached on oGi, separately from the window's caches, so a
                ' window-level IsVinyl result is never reused for glass.
                If bSkip Then
                    If oGi.CFNotSet_IsVinyl Then
                        oGi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oGi.CFNotSet_IsVinyl = False
                    End If
                    bSkip = Not oGi.CF_IsVinyl
                End If
                ' RunNewGlass is evaluated only for a glass that matched the answer and is not
                ' vinyl.
                If bSkip Then
                    If oGi.CFNotSet_RunNewGlass Then
                        oGi.CF_RunNewGlass = Me.CustomCondition("RunNewGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oGi.CFNotSet_RunNewGlass = False
                    End If
                    bSkip = Not oGi.CF_RunNewGlass
                End If
                ' Each following glass alternative runs only while bSkip is False, with the same
                ' either-or logic as the window Impact chain.
                If Not bSkip Then
                    bSkip = oGi.QV91_Performance_PerformanceAnswer = "Impact Missile D - Zone 3 - Not Rated" AndAlso Me.IsVisible(oGi.Q91_Performance_Performance)
                    If bSkip Then
                        If oGi.CFNotSet_IsVinyl Then
                            oGi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oGi.CF_IsVinyl
                    End If
                    If bSkip Then
                        If oGi.CFNotSet_RunNewGlass Then
                            oGi.CF_RunNewGlass = Me.CustomCondition("RunNewGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_RunNewGlass = False
                        End If
                        bSkip = Not oGi.CF_RunNewGlass
                    End If
                End If
                If Not bSkip Then
                    bSkip = oGi.QV91_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso Me.IsVisible(oGi.Q91_Performance_Performance)
                    If bSkip Then
                        If oGi.CFNotSet_IsVinyl Then
                            oGi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oGi.CF_IsVinyl
                    End If
                    If bSkip Then
                        If oGi.CFNotSet_RunNewGlass Then
                            oGi.CF_RunNewGlass = Me.CustomCondition("RunNewGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_RunNewGlass = False
                        End If
                        bSkip = Not oGi.CF_RunNewGlass
                    End If
                End If
                If Not bSkip Then
                    bSkip = oGi.QV91_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Dade County" AndAlso Me.IsVisible(oGi.Q91_Performance_Performance)
                    If bSkip Then
                        If oGi.CFNotSet_IsVinyl Then
                            oGi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oGi.CF_IsVinyl
                    End If
                    If bSkip Then
                        If oGi.CFNotSet_RunNewGlass Then
                            oGi.CF_RunNewGlass = Me.CustomCondition("RunNewGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_RunNewGlass = False
                        End If
                        bSkip = Not oGi.CF_RunNewGlass
                    End If
                End If
                If Not bSkip Then
                    bSkip = oGi.QV91_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso Me.IsVisible(oGi.Q91_Performance_Performance)
                    If bSkip Then
                        If oGi.CFNotSet_IsVinyl Then
                            oGi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oGi.CF_IsVinyl
                    End If
                    If bSkip Then
                        If oGi.CFNotSet_RunNewGlass Then
                            oGi.CF_RunNewGlass = Me.CustomCondition("RunNewGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_RunNewGlass = False
                        End If
                        bSkip = Not oGi.CF_RunNewGlass
                    End If
                End If
                If Not bSkip Then
                    bSkip = oGi.QV91_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso Me.IsVisible(oGi.Q91_Performance_Performance)
                    If bSkip Then
                        If oGi.CFNotSet_IsVinyl Then
                            oGi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oGi.CF_IsVinyl
                    End If
                    If bSkip Then
                        If oGi.CFNotSet_RunNewGlass Then
                            oGi.CF_RunNewGlass = Me.CustomCondition("RunNewGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_RunNewGlass = False
                        End If
                        bSkip = Not oGi.CF_RunNewGlass
                    End If
                End If
                ' This glass chain also accepts "Standard Performance", which the window Impact
                ' chain and the spandrel chain do not list. That gives the glass chain seven
                ' alternatives.
                If Not bSkip Then
                    bSkip = oGi.QV91_Performance_PerformanceAnswer = "Standard Performance" AndAlso Me.IsVisible(oGi.Q91_Performance_Performance)
                    If bSkip Then
                        If oGi.CFNotSet_IsVinyl Then
                            oGi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oGi.CF_IsVinyl
                    End If
                    If bSkip Then
                        If oGi.CFNotSet_RunNewGlass Then
                            oGi.CF_RunNewGlass = Me.CustomCondition("RunNewGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_RunNewGlass = False
                        End If
                        bSkip = Not oGi.CF_RunNewGlass
                    End If
                End If
                If Not bSkip Then
                    bSkip = oGi.QV91_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso Me.IsVisible(oGi.Q91_Performance_Performance)
                    If bSkip Then
                        If oGi.CFNotSet_IsVinyl Then
                            oGi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oGi.CF_IsVinyl
                    End If
                    If bSkip Then
                        If oGi.CFNotSet_RunNewGlass Then
                            oGi.CF_RunNewGlass = Me.CustomCondition("RunNewGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oGi.CFNotSet_RunNewGlass = False
                        End If
                        bSkip = Not oGi.CF_RunNewGlass
                    End If
                End If
                ' True only for a glass whose visible performance answer is in the list and for
                ' which both IsVinyl and RunNewGlass are False.
                If bSkip Then
                    ' ReturnImpactGlassPrice is evaluated for the glass subunit container, so
                    ' every glass of a window can get its own amount.
                    dTempPrice = Me.CustomValue("ReturnImpactGlassPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                    dReturnPrice = dTempPrice
                    ' The modifier is written into the glass subunit container, not into the
                    ' window's unit container.
                    oPMC.SetPriceModValue("Lami Glass", dTempPrice)
                    ' Glass records pass iGlass and SubUnitTypes.GLASS where unit records pass -1,
                    ' which ties the history entry to this pane.
                    Me.AddPricingHistory("Lami Glass", dTempPrice, iWin, iGlass, WeltaRia.SubUnitTypes.GLASS, -1, "=", 85192, dReturnPrice, False)
                End If
            Next iGlass

            '*** Unit Level Price Modifiers ***

            'Fire Rated
            bSkip = oWi.QV93_Unit_FireRatingAnswer = "20 Minute" AndAlso Me.IsVisible(oWi.Q93_Unit_FireRating)
            ' Fire rating matches a single answer and checks no custom conditions, so no condition
            ' cache is touched.
            If bSkip Then
                ' GetFireRatingPrice is evaluated for the unit container. The stored and logged
                ' amounts are the same.
                dTempPrice = Me.CustomValue("GetFireRatingPrice", New NonCS_Pricing.CustomPricingValueParam(oUpmc, m_iPriceBookID))
                dReturnPrice = dTempPrice
                oUpmc.SetPriceModValue("Fire Rated", dTempPrice)
                Me.AddPricingHistory("Fire Rated", dTempPrice, iWin, -1, -1, -1, "=", 85193, dReturnPrice, False)
            End If

            '***   Subunit specific Price Modifiers   ***
            For iSlab As Integer = 0 To oUpmc.lSubUnits(WeltaRia.SubUnitTypes.SPANDREL).Count - 1
                ' oPMC now refers to a spandrel subunit container. The loop count comes from the
                ' container, so lSlabInfos(iWin) must have at least that many entries in matching
                ' order.
                oPMC = oUpmc.lSubUnits(WeltaRia.SubUnitTypes.SPANDREL).Item(iSlab)
                ' oSi carries this spandrel's answers and its own condition caches, filled
                ' separately from those on oWi.
                Dim oSi As SlabInfo_PB7 = lSlabInfos(iWin)(iSlab)
                '##SUB="Impact - High Velocity - Raised Panel Script"
                'Price Set for Spandrels with performance = Impact 3 - High Velocity Hurricane Zone
                bSkip = oSi.QV95_Performance_PerformanceAnswer = "Impact Missile D - Zone 3" AndAlso Me.IsVisible(oSi.Q95_Performance_Performance)
                ' The same six performance answers as the window Impact rule, read from the slab's
                ' own question. The slab must not be component parts and not vinyl, each evaluated
                ' against the spandrel container and cached on oSi.
                If bSkip Then
                    If oSi.CFNotSet_IsComponentParts Then
                        oSi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oSi.CFNotSet_IsComponentParts = False
                    End If
                    bSkip = Not oSi.CF_IsComponentParts
                End If
                If bSkip Then
                    If oSi.CFNotSet_IsVinyl Then
                        oSi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oSi.CFNotSet_IsVinyl = False
                    End If
                    bSkip = Not oSi.CF_IsVinyl
                End If
                ' Reached only if the earlier alternatives left bSkip False. As before, at most
                ' one answer comparison can succeed.
                If Not bSkip Then
                    bSkip = oSi.QV95_Performance_PerformanceAnswer = "Impact Missile D - Zone 3 - Not Rated" AndAlso Me.IsVisible(oSi.Q95_Performance_Performance)
                    If bSkip Then
                        If oSi.CFNotSet_IsComponentParts Then
                            oSi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsComponentParts = False
                        End If
                        bSkip = Not oSi.CF_IsComponentParts
                    End If
                    If bSkip Then
                        If oSi.CFNotSet_IsVinyl Then
                            oSi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oSi.CF_IsVinyl
                    End If
                End If
                If Not bSkip Then
                    bSkip = oSi.QV95_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso Me.IsVisible(oSi.Q95_Performance_Performance)
                    If bSkip Then
                        If oSi.CFNotSet_IsComponentParts Then
                            oSi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsComponentParts = False
                        End If
                        bSkip = Not oSi.CF_IsComponentParts
                    End If
                    If bSkip Then
                        If oSi.CFNotSet_IsVinyl Then
                            oSi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oSi.CF_IsVinyl
                    End If
                End If
                If Not bSkip Then
                    bSkip = oSi.QV95_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Dade County" AndAlso Me.IsVisible(oSi.Q95_Performance_Performance)
                    If bSkip Then
                        If oSi.CFNotSet_IsComponentParts Then
                            oSi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsComponentParts = False
                        End If
                        bSkip = Not oSi.CF_IsComponentParts
                    End If
                    If bSkip Then
                        If oSi.CFNotSet_IsVinyl Then
                            oSi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oSi.CF_IsVinyl
                    End If
                End If
                If Not bSkip Then
                    bSkip = oSi.QV95_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso Me.IsVisible(oSi.Q95_Performance_Performance)
                    If bSkip Then
                        If oSi.CFNotSet_IsComponentParts Then
                            oSi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsComponentParts = False
                        End If
                        bSkip = Not oSi.CF_IsComponentParts
                    End If
                    If bSkip Then
                        If oSi.CFNotSet_IsVinyl Then
                            oSi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oSi.CF_IsVinyl
                    End If
                End If
                If Not bSkip Then
                    bSkip = oSi.QV95_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso Me.IsVisible(oSi.Q95_Performance_Performance)
                    If bSkip Then
                        If oSi.CFNotSet_IsComponentParts Then
                            oSi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsComponentParts = False
                        End If
                        bSkip = Not oSi.CF_IsComponentParts
                    End If
                    If bSkip Then
                        If oSi.CFNotSet_IsVinyl Then
                            oSi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oSi.CF_IsVinyl
                    End If
                End If
                If Not bSkip Then
                    bSkip = oSi.QV95_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso Me.IsVisible(oSi.Q95_Performance_Performance)
                    If bSkip Then
                        If oSi.CFNotSet_IsComponentParts Then
                            oSi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsComponentParts = False
                        End If
                        bSkip = Not oSi.CF_IsComponentParts
                    End If
                    If bSkip Then
                        If oSi.CFNotSet_IsVinyl Then
                            oSi.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            oSi.CFNotSet_IsVinyl = False
                        End If
                        bSkip = Not oSi.CF_IsVinyl
                    End If
                End If
                ' True only for a spandrel that passed one alternative and both side conditions.
                If bSkip Then
                    ' ReturnImpactRaisedPanelPrice is evaluated for the spandrel container, so
                    ' every spandrel can be priced on its own.
                    dTempPrice = Me.CustomValue("ReturnImpactRaisedPanelPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                    dReturnPrice = dTempPrice
                    oPMC.SetPriceModValue("Impact Raised Panel", dTempPrice)
                    ' Records iSlab with SubUnitTypes.SPANDREL so the entry points at this
                    ' spandrel.
                    Me.AddPricingHistory("Impact Raised Panel", dTempPrice, iWin, iSlab, WeltaRia.SubUnitTypes.SPANDREL, -1, "=", 85194, dReturnPrice, False)
                End If
            Next iSlab

            '*** Unit Level Price Modifiers ***

            'Unit Package
            bSkip = oWi.QV96_Unit_UnitPackageAnswer <> "No Package" AndAlso Me.IsVisible(oWi.Q96_Unit_UnitPackage)
            ' Unit Package uses inequality, so any visible answer other than "No Package"
            ' qualifies. Only IsComponentParts is then checked; IsVinyl plays no part in this
            ' rule. The cached IsComponentParts from earlier rules is reused when present.
            If bSkip Then
                If oWi.CFNotSet_IsComponentParts Then
                    oWi.CF_IsComponentParts = Me.CustomCondition("IsComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                    oWi.CFNotSet_IsComponentParts = False
                End If
                bSkip = Not oWi.CF_IsComponentParts
            End If
            ' True only when a package answer is visible and the window is not component parts.
            If bSkip Then
                ' ReturnUnitPackagePrice is evaluated for the unit container and stored under
                ' "Unit Package".
                dTempPrice = Me.CustomValue("ReturnUnitPackagePrice", New NonCS_Pricing.CustomPricingValueParam(oUpmc, m_iPriceBookID))
                dReturnPrice = dTempPrice
                oUpmc.SetPriceModValue("Unit Package", dTempPrice)
                Me.AddPricingHistory("Unit Package", dTempPrice, iWin, -1, -1, -1, "=", 85195, dReturnPrice, False)
            End If

            'Sill
            bSkip = wrapProps.QV97_CasingJambsTrim_DoorSillColorAnswer = "Clear Anodized" AndAlso Me.IsVisible(wrapProps.Q97_CasingJambsTrim_DoorSillColor)
            ' Sill answers come from wrapProps, which is shared by every window, so only the
            ' per-window door-type conditions can make windows differ here. Unlike earlier rules,
            ' the first three alternatives require their condition to be True, not False.
            If bSkip Then
                If oWi.CFNotSet_IsExteriorDoor Then
                    oWi.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                    oWi.CFNotSet_IsExteriorDoor = False
                End If
                ' bSkip takes the condition as is, with no Not. A window that is not an exterior
                ' door fails this alternative.
                bSkip = oWi.CF_IsExteriorDoor
            End If
            ' Reached when the door sill answer did not match or the window is not an exterior
            ' door. Example: door sill "Clear Anodized" and IsExteriorDoor False, but
            ' IsFoldingDoorOrWindow True, sets bSkip True here.
            If Not bSkip Then
                ' Tests the same door sill answer again. Only the condition differs, so this is a
                ' real second route, not a repeat.
                bSkip = wrapProps.QV97_CasingJambsTrim_DoorSillColorAnswer = "Clear Anodized" AndAlso Me.IsVisible(wrapProps.Q97_CasingJambsTrim_DoorSillColor)
                If bSkip Then
                    If oWi.CFNotSet_IsFoldingDoorOrWindow Then
                        oWi.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bSkip = oWi.CF_IsFoldingDoorOrWindow
                End If
            End If
            ' This alternative reads the floor sill color question rather than the door sill one,
            ' paired with IsFSCSlidingDoor.
            If Not bSkip Then
                bSkip = wrapProps.QV98_CasingJambsTrim_FloorSillColorAnswer = "Clear Anodized" AndAlso Me.IsVisible(wrapProps.Q98_CasingJambsTrim_FloorSillColor)
                If bSkip Then
                    If oWi.CFNotSet_IsFSCSlidingDoor Then
                        oWi.CF_IsFSCSlidingDoor = Me.CustomCondition("IsFSCSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsFSCSlidingDoor = False
                    End If
                    bSkip = oWi.CF_IsFSCSlidingDoor
                End If
            End If
            ' Last route: door sill "Clear Anodized" on a window where IsPivotDoor is True and
            ' IsVistaLuxeAL is False.
            If Not bSkip Then
                bSkip = wrapProps.QV97_CasingJambsTrim_DoorSillColorAnswer = "Clear Anodized" AndAlso Me.IsVisible(wrapProps.Q97_CasingJambsTrim_DoorSillColor)
                If bSkip Then
                    If oWi.CFNotSet_IsPivotDoor Then
                        oWi.CF_IsPivotDoor = Me.CustomCondition("IsPivotDoor", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsPivotDoor = False
                    End If
                    bSkip = oWi.CF_IsPivotDoor
                End If
                ' IsVistaLuxeAL is evaluated only for a pivot door.
                If bSkip Then
                    If oWi.CFNotSet_IsVistaLuxeAL Then
                        oWi.CF_IsVistaLuxeAL = Me.CustomCondition("IsVistaLuxeAL", New NonCS_Pricing.CustomPricingConditionParam(oUpmc, m_iPriceBookID))
                        oWi.CFNotSet_IsVistaLuxeAL = False
                    End If
                    ' Negated, unlike the other Sill conditions, so a pivot door for which
                    ' IsVistaLuxeAL is True gets no sill modifier through this route.
                    bSkip = Not oWi.CF_IsVistaLuxeAL
                End If
            End If
            ' Whichever of the four routes matched, the amount comes from
            ' ReturnDoorSillColorPrice, including the route that tested the floor sill color.
            If bSkip Then
                dTempPrice = Me.CustomValue("ReturnDoorSillColorPrice", New NonCS_Pricing.CustomPricingValueParam(oUpmc, m_iPriceBookID))
                dReturnPrice = dTempPrice
                oUpmc.SetPriceModValue("Sill", dTempPrice)
                ' Logs the Sill modifier with -1 subunit slots, like the other unit-level rules.
                ' This is the last rule run for the window before iWin moves on.
                Me.AddPricingHistory("Sill", dTempPrice, iWin, -1, -1, -1, "=", 85196, dReturnPrice, False)
            End If
        Next iWin
    End Sub

End Class
