' Sets the "Base Price" modifier for each window that is vertical, has series ID 37, shows the
' performance question, and has one of two performance answers, but only when one of ten condition
' chains over custom pricing flags holds. For each window index the code takes that window's
' PriceModContainer from m_lUnitPriceMods and its WindowInfo_PB7, then tries the chains in order
' and stops at the first that passes. A custom flag is fetched through CustomCondition the first
' time a chain needs it. The result is cached on the WindowInfo_PB7 with a CFNotSet_ marker, so
' later chains reuse the stored answer. A window that passes gets a dimensional lookup from a
' transom base-price table, and that value goes to its container and to the pricing history.
Imports System
Imports System.Math
Imports WeltaRia.Ria
Imports WeltaRia.AVSAWrapping
Imports WeltaRia.OpsMultiAvsa
Imports WeltaRia.Data

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "PriceBook Ixvenex (7)"

    ''' <summary>
    ''' Walks all windows in one pass and mutates two things: the WindowInfo_PB7 objects, by caching
    ''' custom flags on them, and the per-window price containers. iWindowCount must not exceed the
    ''' lengths of m_lUnitPriceMods, lWinInfos and lGaInfos, and iWindowsetCount must not exceed
    ''' that of lWsInfos, or the indexing throws. A window that fails every chain is left without
    ''' any Base Price write from this method.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S31(iWindowCount As Integer, iMullCount As Integer, iWindowsetCount As Integer, oWrap As AVSAWrapping,
    wrapProps As WrapInfo_PB7, lWsInfos As WindowSetInfo_PB7(), lMullInfos As MullInfo_PB7(), lWinInfos As WindowInfo_PB7(),
    lGaInfos As GrilleAppInfo_PB7(), lGlassInfos As GlassInfo_PB7()(), lSlabInfos As SlabInfo_PB7()(), lWoodPanelInfos As WoodPanelInfo_PB7()())
        ' dVBase holds the looked-up base price and dVUnitPrice mirrors it for the history call.
        ' Both are declared once for the whole method, so after a window that fails every chain
        ' they still hold an earlier window's value, but they are only read inside the final If.
        Dim dVBase As Single, dVUnitPrice As Single
        Dim gaInfo As GrilleAppInfo_PB7
        Dim bCondition As Boolean
        ' Container of the current window. It is the target of SetPriceModValue, and together with
        ' m_iPriceBookID it is wrapped into every CustomPricingConditionParam handed to
        ' CustomCondition.
        Dim oVTG_dVUnitPrice As PriceModContainer
        Dim winInfo As WindowInfo_PB7
        ' Initialised to Nothing once, before the window loop, and never reset per window.
        Dim wsInfo As WindowSetInfo_PB7 = Nothing

        'Verticals [Verticals]
        'Pricing Description:
        'CUSTOM
        For iWindowNum As Integer = 0 To iWindowCount - 1
            ' CType throws InvalidCastException if the element at this index is not a
            ' PriceModContainer, and no Nothing check is made before the container is used below.
            oVTG_dVUnitPrice = CType(m_lUnitPriceMods(iWindowNum), PriceModContainer)
            winInfo = lWinInfos(iWindowNum)
            gaInfo = lGaInfos(iWindowNum)

            ' Linear scan: the first window set whose Windows collection contains this window's
            ' oWindow is taken, and Exit For stops the scan. If no set contains it, wsInfo keeps
            ' what it held from an earlier window, or Nothing on the first window.
            For iWindowsetNum As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowsetNum).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(iWindowsetNum)
                    Exit For
                End If
            Next

            ' Chain 1 of ten. Every chain opens with the same four tests: vertical shape, series
            ' 37, an exact performance answer string, and the performance question visible.
            ' AndAlso short-circuits, so IsVisible is only called when the first three match.
            ' Chains 1 to 5 require the Zone 4 answer and chains 6 to 10 the high velocity
            ' hurricane zone answer, so a window can only satisfy chains from one half.
            bCondition = (winInfo.iShape = WindowTypes.Vertical AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance) = True)
            If bCondition Then
                ' Lazy cache: a True CFNotSet_ marker means the flag has not yet been fetched for
                ' this window. CustomCondition is called once, the result is stored in the CF_
                ' field, and only then is the marker cleared. If CustomCondition throws, the
                ' marker stays set and a later chain would try again.
                If winInfo.CFNotSet_IsCasementAwningTransom Then
                    winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                    winInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' Chain 1 is casement/awning transom AND not loose frame AND not loose glass AND
                ' standard round top. Each later step is guarded by If bCondition, so once one
                ' test fails the remaining flags of this chain are not fetched.
                bCondition = winInfo.CF_IsCasementAwningTransom
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsLooseFrame Then
                    winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Negated: all ten chains require IsLooseFrame to be False, so a loose-frame
                ' window can never reach the base-price lookup.
                bCondition = Not winInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Likewise negated in all ten chains, so loose-glass windows are excluded too.
                bCondition = Not winInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' Example: a Zone 4 window whose IsCasementAwningTransom is False fails at the
                ' first flag. IsLooseFrame, IsLooseGlass and IsStandardRoundTop stay unfetched,
                ' and chain 2 fetches them when it runs.
                bCondition = winInfo.CF_IsStandardRoundTop
            End If

            ' Each later chain runs only while no earlier chain has passed. Once bCondition is
            ' True every remaining If Not bCondition block is skipped, so the first passing chain
            ' ends all further CustomCondition calls for this window.
            If Not bCondition Then
                ' Chain 2 is not loose frame, not loose glass, standard round top, and swinging
                ' door transom. The opening tests are evaluated again because bCondition was
                ' overwritten by chain 1's outcome.
                bCondition = (winInfo.iShape = WindowTypes.Vertical AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance) = True)
                If bCondition Then
                    ' If chain 1 already fetched IsLooseFrame, this branch is skipped and the
                    ' cached value is read.
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
                If bCondition Then
                    ' Worked case for a Zone 4 window with casement False, loose frame False,
                    ' loose glass False, round top True and swinging door True. Chain 1 stops at
                    ' casement. Here loose frame and loose glass are fetched, and both negate to
                    ' True. Round top is fetched True and this fetch returns True, so bCondition
                    ' ends True and chains 3 to 10 are skipped.
                    If winInfo.CFNotSet_IsSwingingDoorTransom Then
                        winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = winInfo.CF_IsSwingingDoorTransom
                End If
            End If

            ' Chain 3 is not loose frame, not loose glass, sliding door transom, and standard
            ' round top. Unlike chain 2, the transom flag is tested before round top, which
            ' changes which flags get fetched when a test fails part way.
            If Not bCondition Then
                bCondition = (winInfo.iShape = WindowTypes.Vertical AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance) = True)
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    ' For a window that is no sliding door transom, IsStandardRoundTop is not
                    ' fetched by this chain, though an earlier chain may already have cached it.
                    If winInfo.CFNotSet_IsSlidingDoorTransom Then
                        winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = winInfo.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' Chain 4 follows the order of chain 3, with single hung transom in place of sliding
            ' door transom.
            If Not bCondition Then
                bCondition = (winInfo.iShape = WindowTypes.Vertical AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance) = True)
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsSingleHungTransom Then
                        winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' Chain 5 tests double hung transom first, before loose frame and loose glass. A
            ' window that is not a double hung transom makes this chain fetch no other flag.
            If Not bCondition Then
                bCondition = (winInfo.iShape = WindowTypes.Vertical AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance) = True)
                If bCondition Then
                    If winInfo.CFNotSet_IsDoubleHungTransom Then
                        winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' Chains 6 to 10 repeat chains 1 to 5 step for step; they differ only in requiring the
            ' high velocity hurricane zone answer.
            If Not bCondition Then
                ' A window with that answer reaches here with no flag fetched yet, since chains 1
                ' to 5 fail on the answer string before any CustomCondition call. Conversely, a
                ' Zone 4 window fails here, so chains 6 to 10 add no calls for it. This is chain
                ' 6, the counterpart of chain 1 (casement/awning transom first).
                bCondition = (winInfo.iShape = WindowTypes.Vertical AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance) = True)
                If bCondition Then
                    If winInfo.CFNotSet_IsCasementAwningTransom Then
                        winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCondition = winInfo.CF_IsCasementAwningTransom
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If

            If Not bCondition Then
                ' Chain 7, the counterpart of chain 2, with swinging door transom checked last.
                bCondition = (winInfo.iShape = WindowTypes.Vertical AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance) = True)
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsSwingingDoorTransom Then
                        winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = winInfo.CF_IsSwingingDoorTransom
                End If
            End If

            If Not bCondition Then
                ' Chain 8, the counterpart of chain 3, for the sliding door transom.
                bCondition = (winInfo.iShape = WindowTypes.Vertical AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance) = True)
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsSlidingDoorTransom Then
                        winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = winInfo.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If

            If Not bCondition Then
                ' Chain 9, the counterpart of chain 4, for the single hung transom.
                bCondition = (winInfo.iShape = WindowTypes.Vertical AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance) = True)
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsSingleHungTransom Then
                        winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If

            If Not bCondition Then
                ' Chain 10, the counterpart of chain 5, with double hung transom fetched before
                ' the loose-frame and loose-glass tests.
                bCondition = (winInfo.iShape = WindowTypes.Vertical AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(winInfo.Q26_Performance_Performance) = True)
                If bCondition Then
                    If winInfo.CFNotSet_IsDoubleHungTransom Then
                        winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = winInfo.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseFrame Then
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsLooseGlass Then
                        winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not winInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oVTG_dVUnitPrice, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCondition = winInfo.CF_IsStandardRoundTop
                End If
            End If

            ' bCondition holds the outcome of the last chain that ran, so it is True only if some
            ' chain passed. A window that fails all ten gets neither a Base Price write nor a
            ' history entry here, and its container keeps whatever it held.
            If bCondition Then
                ' Passes the window's containing unit to DimensionalLookup with the AddHeightRound
                ' dimension set, the CurrentDimRound rounding mode and the named transom table.
                ' The second argument is Nothing and the trailing False and 0 are passed as given.
                ' Every chain feeds the same lookup, so which transom flag matched decides only
                ' whether the lookup happens, not its inputs.
                dVBase = DimensionalLookup(oVTG_dVUnitPrice.ContainingUnit, Nothing, DimensionSets.AddHeightRound, False, RoundFirst.CurrentDimRound, "IxvenexTransomSegHeadBasePrices IPD", 0)
                ' No modifier is added on top of the base in this method, so the unit price equals
                ' the base when both reach the history call.
                dVUnitPrice = dVBase
                ' Stores the looked-up value under the name "Base Price" in this window's
                ' container.
                oVTG_dVUnitPrice.SetPriceModValue("Base Price", dVBase)
                ' Records the step against iWindowNum with the base and unit price, which are
                ' equal here. The omitted optional arguments take their declared defaults, and
                ' 85753 and False are passed unchanged.
                AddPricingHistory("Base Price", dVBase, iWindowNum, , , , , 85753, dVUnitPrice, False)
            End If
        Next
    End Sub

#End Region

End Class
