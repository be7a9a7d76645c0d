' Sets a height-based "Base Price" on window units that are Picture-shaped, belong to series 37,
' have a visible Q26 performance question, and have one of two performance answers, provided one
' of eight transom condition groups also holds. For each window index, the method takes the
' matching price mod container and window info and locates the window's set. It then tests the
' condition groups in turn, stopping at the first one that passes. Custom conditions are evaluated
' lazily and cached on the window info, so a flag computed in one group is reused by later groups.
' When a group passes, a height lookup gives the price, which is written to the container and
' logged to the pricing history. The code is compiled only when the PocketKnife symbol is not
' defined.
#If Not PocketKnife Then

Imports System.Math
Imports WeltaRia.Utility
Imports WeltaRia.DataAccess
Imports WeltaRia.PKLibrary.Extensions
Imports WeltaRia.CatalogManager

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Generated Code"


#Region "PriceMods"
#Region "Price Book Bindings"

''' <summary>
''' Walks windows 0 to iWindowCount - 1, so lWinInfos, lGaInfos and m_lUnitPriceMods must each hold
''' at least iWindowCount entries at matching indexes. If iWindowCount is zero, nothing is priced.
''' The window set, grille and other info arguments are read only as shown below. The result is a
''' side effect on each window's PriceModContainer and on the pricing history, not a return value.
''' </summary>
<JitInPKCachingAttribute()> _
Private Overloads Sub GeneratePriceMods_PB7_S17(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    ' Single precision, because the lookup result is stored and logged in the same type.
    Dim dPrice As Single
    Dim dRoundedPrice As Single
    Dim oWinInfo As WindowInfo_PB7
    Dim oGaInfo As GrilleAppInfo_PB7
    ' Declared outside the window loop and not reset per window, so if no set contains the current
    ' window, it keeps the value found for an earlier window (or Nothing on the first pass).
    Dim oWindowSetInfo As WindowSetInfo_PB7 = Nothing
    Dim bApplyPriceMod As Boolean
    ' Container for the current window. It is both the target of SetPriceModValue and the context
    ' passed to every CustomCondition call.
    Dim oPMC As PriceModContainer
    Dim iIndex As Integer

    For iIndex = 0 To iWindowCount - 1
        ' The cast assumes m_lUnitPriceMods really is a List(Of PriceModContainer); any other
        ' runtime type makes CType throw InvalidCastException. Position iIndex is assumed to line
        ' up with lWinInfos(iIndex).
        oPMC = CType(m_lUnitPriceMods, List(Of PriceModContainer))(iIndex)
        oWinInfo = lWinInfos(iIndex)
        oGaInfo = lGaInfos(iIndex)

        Dim iWindowsetIndex As Integer
        ' Linear search over the window sets. The first set whose Windows list contains this
        ' window wins, and Exit For stops the scan so later sets are not checked.
        For iWindowsetIndex = 0 To iWindowsetCount - 1
            ' Windows is cast to ArrayList, whose Contains compares by Equals, so the match
            ' depends on how the window type defines equality.
            If CType(lWsInfos(iWindowsetIndex).windowSet.Windows, ArrayList).Contains(oWinInfo.oWindow) Then
                oWindowSetInfo = lWsInfos(iWindowsetIndex)
                Exit For
            End If
        Next

        ' First of eight alternative groups. Each group starts with the same base test: Picture
        ' shape, series 37, the exact performance answer text, and a visible Q26 question. AndAlso
        ' short-circuits, so IsVisible runs only when the first three tests pass. The answer must
        ' match the string exactly, including case and spacing.
        bApplyPriceMod = ((oWinInfo.iShape = WeltaRia.WindowTypes.Picture AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
        If bApplyPriceMod Then
            ' Lazy evaluation pattern used throughout. The CFNotSet_ flag is True until the custom
            ' condition has been computed once for this window. After that, the cached CF_ value
            ' is read, so each named CustomCondition runs at most once per window info object
            ' here, however many groups test it.
            If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsDoubleHungTransom = False
            End If
            ' Group 1 requires a double-hung transom. This flag is used as is, while the
            ' loose-frame, loose-glass and oversized flags that follow are negated.
            bApplyPriceMod = oWinInfo.CF_IsDoubleHungTransom
        End If
        If bApplyPriceMod Then
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            ' Because each step runs only while bApplyPriceMod is still True, the first failing
            ' condition ends the group, and later custom conditions in it are not computed or
            ' cached.
            bApplyPriceMod = Not oWinInfo.CF_IsLooseFrame
        End If
        If bApplyPriceMod Then
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            bApplyPriceMod = Not oWinInfo.CF_IsLooseGlass
        End If
        If bApplyPriceMod Then
            If oWinInfo.CFNotSet_IsOversized Then
                oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_IsOversized = False
            End If
            bApplyPriceMod = Not oWinInfo.CF_IsOversized
        End If
        If bApplyPriceMod Then
            If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
            End If
            ' Every group ends with UseStandardVinylBasePrice, so no group can pass unless that
            ' custom condition is True for the window.
            bApplyPriceMod = oWinInfo.CF_UseStandardVinylBasePrice
        End If
        ' Group 2 runs only if group 1 failed. The eight groups together form an OR of AND chains,
        ' and the first passing group leaves bApplyPriceMod True, which skips every later group.
        If Not (bApplyPriceMod) Then
            ' The base test is repeated in each group rather than stored once. A window that
            ' failed it in group 1 fails it again here, so groups 2 to 4 cost only these
            ' comparisons for it.
            bApplyPriceMod = ((oWinInfo.iShape = WeltaRia.WindowTypes.Picture AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseFrame
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseGlass
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsOversized
            End If
            ' Group 2 needs a sliding door transom instead of the double-hung one. Example: a
            ' window that passes the base test with IsDoubleHungTransom False fails group 1 at its
            ' second check. Here it reuses the cached loose-frame, loose-glass and oversized
            ' results from group 1 if those were computed. If IsSlidingDoorTransom and
            ' UseStandardVinylBasePrice are True, it is priced.
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                    oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                End If
                bApplyPriceMod = oWinInfo.CF_IsSlidingDoorTransom
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bApplyPriceMod = oWinInfo.CF_UseStandardVinylBasePrice
            End If
        End If
        If Not (bApplyPriceMod) Then
            ' Group 3 follows the same Zone 4 base test, but the casement/awning transom check
            ' comes first, before the loose and oversized checks.
            bApplyPriceMod = ((oWinInfo.iShape = WeltaRia.WindowTypes.Picture AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                    oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bApplyPriceMod = oWinInfo.CF_IsCasementAwningTransom
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseFrame
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseGlass
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsOversized
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bApplyPriceMod = oWinInfo.CF_UseStandardVinylBasePrice
            End If
        End If
        ' Group 4 is the last Zone 4 variant and keys on a single-hung transom.
        If Not (bApplyPriceMod) Then
            bApplyPriceMod = ((oWinInfo.iShape = WeltaRia.WindowTypes.Picture AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseFrame
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseGlass
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsOversized
            End If
            ' IsSingleHungTransom is checked only after the three negated flags, so for a window
            ' with a loose frame this custom condition is never evaluated in this group.
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bApplyPriceMod = oWinInfo.CF_IsSingleHungTransom
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bApplyPriceMod = oWinInfo.CF_UseStandardVinylBasePrice
            End If
        End If
        If Not (bApplyPriceMod) Then
            ' Groups 5 to 8 repeat the four transom patterns of groups 1 to 4, but require the
            ' "High Velocity Hurricane Zone - Not Rated" answer instead. A window can satisfy at
            ' most one of the two answer strings, so at most one half of the groups can pass the
            ' base test.
            bApplyPriceMod = ((oWinInfo.iShape = WeltaRia.WindowTypes.Picture AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsDoubleHungTransom Then
                    oWinInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bApplyPriceMod = oWinInfo.CF_IsDoubleHungTransom
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseFrame
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseGlass
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsOversized
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bApplyPriceMod = oWinInfo.CF_UseStandardVinylBasePrice
            End If
        End If
        ' Group 6 mirrors group 2, using the sliding door transom under the hurricane-zone answer.
        If Not (bApplyPriceMod) Then
            bApplyPriceMod = ((oWinInfo.iShape = WeltaRia.WindowTypes.Picture AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseFrame
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseGlass
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsOversized
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                    oWinInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                End If
                bApplyPriceMod = oWinInfo.CF_IsSlidingDoorTransom
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bApplyPriceMod = oWinInfo.CF_UseStandardVinylBasePrice
            End If
        End If
        ' Group 7 mirrors group 3, with the casement/awning transom under the hurricane-zone
        ' answer.
        If Not (bApplyPriceMod) Then
            bApplyPriceMod = ((oWinInfo.iShape = WeltaRia.WindowTypes.Picture AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                    oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bApplyPriceMod = oWinInfo.CF_IsCasementAwningTransom
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseFrame
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseGlass
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsOversized
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bApplyPriceMod = oWinInfo.CF_UseStandardVinylBasePrice
            End If
        End If
        ' Group 8 mirrors group 4, with the single-hung transom under the hurricane-zone answer.
        ' If this group also fails, bApplyPriceMod stays False and the window gets no price from
        ' this method.
        If Not (bApplyPriceMod) Then
            bApplyPriceMod = ((oWinInfo.iShape = WeltaRia.WindowTypes.Picture AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance)))
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseFrame
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsLooseGlass
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                bApplyPriceMod = Not oWinInfo.CF_IsOversized
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_IsSingleHungTransom Then
                    oWinInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bApplyPriceMod = oWinInfo.CF_IsSingleHungTransom
            End If
            If bApplyPriceMod Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bApplyPriceMod = oWinInfo.CF_UseStandardVinylBasePrice
            End If
        End If
        ' Pricing is the same whichever of the eight groups passed. Only the price lookup and
        ' recording below depend on the outcome.
        If bApplyPriceMod Then
            'price applied in rule(s): Projected Window Pricing;
            'and source (application) sequence number(s): 33;85777;85729
            dPrice = DimensionalLookup(oPMC.ContainingUnit, Nothing, DimensionSets.Height, False, RoundFirst.Height, "WindquestTransomBasePrices IPD", 0)
            ' No rounding step is applied here, so the value logged as the rounded price equals
            ' the looked-up price.
            dRoundedPrice = dPrice
            ' Writes the looked-up value into the container under the "Base Price" key. The value
            ' is written even if the lookup returns zero.
            oPMC.SetPriceModValue("Base Price", dPrice)
            ' Logs the assignment against this window's index, with the same sequence number shown
            ' in the rule comment above. The rounded and unrounded values are identical.
            AddPricingHistory("Base Price", dPrice, iIndex, -1, CType(-1, SubUnitTypes), -1, "=", 85729, dRoundedPrice, False)
            'price applied in rule(s): Projected Window Pricing;
            'and source (application) sequence number(s): 33;85777;85729
        End If
    Next

End Sub

#End Region 'Price Books (Bindings)
#End Region 'PriceMods
#End Region 'Generated Code

End Class
#End If
