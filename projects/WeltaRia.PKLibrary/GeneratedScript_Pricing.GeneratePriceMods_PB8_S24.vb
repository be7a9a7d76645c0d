' Sets a window's "Base Price" price mod from a dimensional price table when the window passes one
' of ten rule branches. The branches test shape, series, performance answer, question visibility
' and a chain of custom pricing conditions. For each window index, the price-mod container, window
' info and grille info are read from three collections at that same index, so m_lUnitPriceMods,
' lWinInfos and lGaInfos must each hold at least iWindowCount entries in matching order. A branch
' runs only while no earlier branch has passed. Custom condition answers are computed through
' CustomCondition on first need and stored on the window info, so later branches read the stored
' answer. For a window that passes, the looked-up value is set on its container and the same value
' is written to the pricing history.
Imports System
Imports System.Math
Imports System.Collections
Imports System.Runtime.InteropServices
Imports WeltaRia.Data.DataAccess.Interface
Imports WeltaRia.Data
Imports System.Data.OleDb
Imports ZALDETIA.BusinessLogic3Tier
Imports ZALDETIA.Primitives
Imports ZALDETIA.Primitives3Tier
Imports WeltaRia
Imports WeltaRia.ExcelInterface


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " Pricing Generated Subs "
    ''' <summary>
    ''' iWindowCount bounds the outer loop and iWindowsetCount bounds the window set search, so
    ''' neither may exceed the length of the collections it indexes, or the indexing throws.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S24(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' Set equal to the lookup result and passed to AddPricingHistory as its later value
        ' argument, after the "=" operator and the numeric argument.
        Dim o_8221827 As Single
        ' Receives the DimensionalLookup result; the same value goes to the container and to the
        ' history entry.
        Dim f_8221827 As Single
        Dim ga As GrilleAppInfo_PB8
        ' Holds the running verdict through every branch. Any step can turn it False. Once a
        ' branch ends with it True, every later branch is skipped because each one starts with If
        ' Not bIncludeMod.
        Dim bIncludeMod As Boolean
        Dim pmcContainer As PriceModContainer
        Dim winfo As WindowInfo_PB8
        ' Declared outside the window loop and not reset for each window. If no window set
        ' contains the current window, it keeps the set found for an earlier window, or Nothing if
        ' no earlier window matched.
        Dim wsInfo As WindowSetInfo_PB8 = Nothing

        Dim iWinIndex As Integer = 0

        ' Windows are handled by index from 0 to iWindowCount - 1. A count of zero or less skips
        ' the loop, and nothing is priced.
        For iWinIndex = 0 To iWindowCount - 1
            ' DirectCast requires m_lUnitPriceMods to be a generic List of PriceModContainer at
            ' run time; any other type throws InvalidCastException. An index past the end of the
            ' list throws ArgumentOutOfRangeException.
            pmcContainer = DirectCast(m_lUnitPriceMods, System.Collections.Generic.List(Of NonCS_Pricing.PriceModContainer))(iWinIndex)
            ' Taken at the same index as the container, so the answers cached on winfo belong to
            ' the window whose container is priced.
            winfo = lWinInfos(iWinIndex)
            ga = lGaInfos(iWinIndex)
            Dim iWinsetIndex As Integer
            ' Linear search over the window sets. ArrayList.Contains compares items with Equals,
            ' and Exit For keeps the first set that holds the window.
            For iWinsetIndex = 0 To iWindowsetCount - 1
                If DirectCast(lWsInfos(iWinsetIndex).windowSet.Windows, System.Collections.ArrayList).Contains(winfo.oWindow) Then
                    wsInfo = lWsInfos(iWinsetIndex)
                    Exit For
                End If
            Next

            ' First branch: shape 12, series 37, performance answer "Impact Missile D - Zone 4"
            ' and a visible performance question. AndAlso stops at the first false test, so
            ' IsVisible runs only when the three value checks pass. The casement-awning,
            ' loose-frame, loose-glass and round-top steps follow.
            bIncludeMod = winfo.iShape = 12 AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso (IsVisible(winfo.Q26_Performance_Performance))
            If bIncludeMod Then
                ' Every custom condition uses this pattern. While its not-set flag is True,
                ' CustomCondition is called with the container and price book ID, the answer is
                ' stored on winfo, and the flag is cleared. If the flag was already cleared when
                ' this sub ran, the stored answer is used and no call is made.
                If winfo.CFNotSet_IsCasementAwningTransom Then
                    winfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                    winfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' Each branch requires one particular transom kind to be True; here the
                ' casement-awning answer is taken as it stands.
                bIncludeMod = winfo.CF_IsCasementAwningTransom
            End If
            ' Each step is guarded by If bIncludeMod, so after a failed step the rest of the
            ' branch is neither evaluated nor cached. A condition may therefore still be unset
            ' when the window loop moves on.
            If bIncludeMod Then
                If winfo.CFNotSet_IsLooseFrame Then
                    winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrame = False
                End If
                ' The loose-frame and loose-glass answers are negated, so a branch survives only
                ' when both are False.
                bIncludeMod = Not winfo.CF_IsLooseFrame
            End If
            If bIncludeMod Then
                If winfo.CFNotSet_IsLooseGlass Then
                    winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseGlass = False
                End If
                bIncludeMod = Not winfo.CF_IsLooseGlass
            End If
            ' Standard round top must be True in every branch.
            If bIncludeMod Then
                If winfo.CFNotSet_IsStandardRoundTop Then
                    winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardRoundTop = False
                End If
                bIncludeMod = winfo.CF_IsStandardRoundTop
            End If
            ' Second branch, run only when the first failed. The base test is recomputed from
            ' scratch because bIncludeMod does not record which earlier step failed. The steps are
            ' loose frame, loose glass, round top, then swinging-door transom.
            If Not (bIncludeMod) Then
                bIncludeMod = winfo.iShape = 12 AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso (IsVisible(winfo.Q26_Performance_Performance))
                If bIncludeMod Then
                    ' If the first branch got as far as the loose-frame step, the answer is
                    ' already stored, and this step reads it without calling CustomCondition.
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseFrame
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseGlass
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsStandardRoundTop Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bIncludeMod = winfo.CF_IsStandardRoundTop
                End If
                ' Here the transom kind is checked last, after round top, unlike the first branch.
                If bIncludeMod Then
                    If winfo.CFNotSet_IsSwingingDoorTransom Then
                        winfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bIncludeMod = winfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Third branch: same base test, with the sliding-door transom checked before round
            ' top.
            If Not (bIncludeMod) Then
                bIncludeMod = winfo.iShape = 12 AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso (IsVisible(winfo.Q26_Performance_Performance))
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseFrame
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseGlass
                End If
                If bIncludeMod Then
                    ' Evaluated only in this branch and its "High Velocity Hurricane Zone" twin,
                    ' so it is called only for windows that reach this step.
                    If winfo.CFNotSet_IsSlidingDoorTransom Then
                        winfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bIncludeMod = winfo.CF_IsSlidingDoorTransom
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsStandardRoundTop Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bIncludeMod = winfo.CF_IsStandardRoundTop
                End If
            End If
            ' Fourth branch: same base test and negated loose checks, with the single-hung transom
            ' checked before round top.
            If Not (bIncludeMod) Then
                bIncludeMod = winfo.iShape = 12 AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso (IsVisible(winfo.Q26_Performance_Performance))
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseFrame
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseGlass
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsSingleHungTransom Then
                        winfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bIncludeMod = winfo.CF_IsSingleHungTransom
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsStandardRoundTop Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bIncludeMod = winfo.CF_IsStandardRoundTop
                End If
            End If
            ' Fifth branch: the double-hung transom test comes first, before the loose-frame and
            ' loose-glass steps. A window that is not a double-hung transom fails here without
            ' reading those answers again.
            If Not (bIncludeMod) Then
                bIncludeMod = winfo.iShape = 12 AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso (IsVisible(winfo.Q26_Performance_Performance))
                If bIncludeMod Then
                    If winfo.CFNotSet_IsDoubleHungTransom Then
                        winfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bIncludeMod = winfo.CF_IsDoubleHungTransom
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseFrame
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseGlass
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsStandardRoundTop Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bIncludeMod = winfo.CF_IsStandardRoundTop
                End If
            End If
            ' The last five branches repeat the first five transom variants in the same step
            ' order. The only change is that the performance answer must be "High Velocity
            ' Hurricane Zone" instead of "Impact Missile D - Zone 4". A window with either answer
            ' can therefore pass, but only a branch with its own answer can match.
            If Not (bIncludeMod) Then
                ' Example: a shape-12, series-37 window with answer "High Velocity Hurricane Zone"
                ' and a visible question fails all five earlier branches at the answer test. Say
                ' it is a sliding-door transom, not loose, with a standard round top. This branch
                ' caches casement-awning False and stops. The next branch caches loose frame,
                ' loose glass and round top, then fails on swinging door. The branch after that
                ' reads the cached answers, caches sliding door True and passes.
                bIncludeMod = winfo.iShape = 12 AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso (IsVisible(winfo.Q26_Performance_Performance))
                If bIncludeMod Then
                    If winfo.CFNotSet_IsCasementAwningTransom Then
                        winfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bIncludeMod = winfo.CF_IsCasementAwningTransom
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseFrame
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseGlass
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsStandardRoundTop Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bIncludeMod = winfo.CF_IsStandardRoundTop
                End If
            End If
            ' Seventh branch: swinging-door transom, checked after round top, as in the second
            ' branch.
            If Not (bIncludeMod) Then
                bIncludeMod = winfo.iShape = 12 AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso (IsVisible(winfo.Q26_Performance_Performance))
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseFrame
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseGlass
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsStandardRoundTop Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bIncludeMod = winfo.CF_IsStandardRoundTop
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsSwingingDoorTransom Then
                        winfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bIncludeMod = winfo.CF_IsSwingingDoorTransom
                End If
            End If
            ' Eighth branch: sliding-door transom before round top. This is where the example
            ' window above passes.
            If Not (bIncludeMod) Then
                bIncludeMod = winfo.iShape = 12 AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso (IsVisible(winfo.Q26_Performance_Performance))
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseFrame
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseGlass
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsSlidingDoorTransom Then
                        winfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bIncludeMod = winfo.CF_IsSlidingDoorTransom
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsStandardRoundTop Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bIncludeMod = winfo.CF_IsStandardRoundTop
                End If
            End If
            ' Ninth branch: single-hung transom before round top.
            If Not (bIncludeMod) Then
                bIncludeMod = winfo.iShape = 12 AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso (IsVisible(winfo.Q26_Performance_Performance))
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseFrame
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseGlass
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsSingleHungTransom Then
                        winfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bIncludeMod = winfo.CF_IsSingleHungTransom
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsStandardRoundTop Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bIncludeMod = winfo.CF_IsStandardRoundTop
                End If
            End If
            ' Tenth and last branch: double-hung transom checked first. If it fails, bIncludeMod
            ' stays False and this window gets no base price from this sub.
            If Not (bIncludeMod) Then
                bIncludeMod = winfo.iShape = 12 AndAlso winfo.iSeriesID = 37 AndAlso winfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso (IsVisible(winfo.Q26_Performance_Performance))
                If bIncludeMod Then
                    If winfo.CFNotSet_IsDoubleHungTransom Then
                        winfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bIncludeMod = winfo.CF_IsDoubleHungTransom
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseFrame
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsLooseGlass Then
                        winfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseGlass = False
                    End If
                    bIncludeMod = Not winfo.CF_IsLooseGlass
                End If
                If bIncludeMod Then
                    If winfo.CFNotSet_IsStandardRoundTop Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(pmcContainer, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bIncludeMod = winfo.CF_IsStandardRoundTop
                End If
            End If
            ' True here only if some branch passed every step. Every branch leads to the same
            ' pricing action, so which branch matched does not change the price written.
            If bIncludeMod Then
                ' The price comes from the table named in the string, using the unit that owns
                ' this container, the wide-depth dimension set and RoundFirst.Second. The Nothing,
                ' False and 0 arguments are passed as they stand.
                f_8221827 = DimensionalLookup(pmcContainer.ContainingUnit, Nothing, DimensionSets.WideDepthSet, False, RoundFirst.Second, "WindquestTransomHalfCircleBasePrices IPD", 0)
                o_8221827 = f_8221827
                ' The lookup result becomes this window's "Base Price" mod value, so each window
                ' that passes gets its own table price.
                pmcContainer.SetPriceModValue("Base Price", f_8221827)
                ' Records the same name and value against this window index with the "=" operator.
                ' The three -1 arguments, the number 87962 and False are passed unchanged.
                AddPricingHistory("Base Price", f_8221827, iWinIndex, -1, -1, -1, "=", 87962, o_8221827, False)
            End If
        Next
    End Sub
#End Region

End Class
