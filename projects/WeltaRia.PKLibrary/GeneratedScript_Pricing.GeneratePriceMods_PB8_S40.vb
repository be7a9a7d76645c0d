' Walks every window index from 0 to iWindowCount - 1 and, for each window, sets up to four price
' mods on the unit price mod container held at the same index of m_lUnitPriceMods. The four mods
' are a base price read from the custom value ReturnKVWPocketReplacementChargeUI, an interior door
' panel price, an interior door frame price, and a zero base price for loose parts. Each mod is
' guarded by a boolean built from the window's series ID, its question answers and visibility, and
' named custom conditions, and each mod that is set is also recorded with AddPricingHistory.
' Custom condition results are cached on the window info through paired CF_ and CFNotSet_ fields,
' so a condition tested in several places calls CustomCondition only once while its CFNotSet_ flag
' stays False. The blocks run in a fixed order, and the zero base price block runs after the first
' base price block, so a window matching both gets 0 as its last Base Price write.
Imports System.Math
Imports ZALDETIA.DataLayer
'  -- End Custom imports -- 


Partial Public Class GeneratedScript_Pricing
  Inherits NonCS_Pricing


  ''=============================================================================
  ''   FUNCTION:           GeneratePriceMods_PB8_S40
  ''
  ''   DESCRIPTION:        Generates all the price mods for PriceBook 8
  ''
  ''   IMPORTANT:          This is a generated method.  If you make changes directly
  ''                       to this method, they will be overwritten!!!
  ''=============================================================================
  <WeltaRia.JitInPKCaching>
  Private Sub GeneratePriceMods_PB8_S40(iWindowCount As Integer, _
                                        iMullCount As Integer, _
                                        iWindowsetCount As Integer, _
                                        oWrap As WeltaRia.AVSAWrapping, _
                                        wrapProps As WrapInfo_PB8, _
                                        lWsInfos() As WindowSetInfo_PB8, _
                                        lMullInfos() As MullInfo_PB8, _
                                        lWinInfos() As WindowInfo_PB8, _
                                        lGaInfos() As GrilleAppInfo_PB8, _
                                        lGlassInfos()() As GlassInfo_PB8, _
                                        lSlabInfos()() As SlabInfo_PB8, _
                                        lWoodPanelInfos()() As WoodPanelInfo_PB8)

    'Variables needed to do all the pricing
    Dim tmpWindow As WindowInfo_PB8
    ' Declared outside the window loop, so when no window set contains the current window, the
    ' search below leaves whatever an earlier window found, or Nothing for the first window.
    Dim tmpWindowSet As WindowSetInfo_PB8 = Nothing
    ' Reused by every pricing block. Each block builds it as an OR of AND groups: a group is tried
    ' only while all earlier groups have left it False, and the block's price mod is set only if
    ' it ends True.
    Dim bPriceCondition As Boolean
    'BEGIN For/Next Windows Loop
    For windowCtr As Integer = 0 To iWindowCount - 1
      ' The same counter indexes m_lUnitPriceMods, lWinInfos and lGaInfos, so all three must hold
      ' at least iWindowCount entries in the same window order. Every price mod for this window is
      ' written into this container.
      Dim oPrevUnitPriceMod As PriceModContainer = m_lUnitPriceMods.Item(windowCtr)
      tmpWindow = lWinInfos(windowCtr)
      Dim tmpGrillApp As GrilleAppInfo_PB8 = lGaInfos(windowCtr)
      ' Linear search for the first window set whose Windows collection contains this window's
      ' oWindow. Exit For stops at the first match, so a window listed in two sets takes the
      ' lower-index set.
      For wsCtr As Integer = 0 To iWindowsetCount - 1
        If (lWsInfos(wsCtr).windowSet.Windows.Contains(tmpWindow.oWindow)) Then
          tmpWindowSet = lWsInfos(wsCtr)
          Exit For
        End If
      Next
      ' Shared by all four pricing blocks below. Each block assigns it before reading it, so no
      ' value carries over from a previous block or window.
      Dim VAR_LocalBasePricePerUnit As Single
      Dim VAR_LocalBasePricePerUnitUI As Single
      'Add up the price of the window
      If tmpWindow.CFNotSet_IsLooseGlass Then
        ' The CFNotSet_ flag marks a condition not yet evaluated for this window. After the first
        ' CustomCondition call, the result stays in CF_IsLooseGlass and the flag is cleared.
        ' Because this test runs unconditionally, IsLooseGlass is evaluated for every window, and
        ' every later IsLooseGlass check reuses the cached value without a new call.
        tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
        tmpWindow.CFNotSet_IsLooseGlass = False
      End If
      ' First base-price group: not loose glass, not a sliding door, not a special radius, vinyl,
      ' and KVWPocketReplacement. Each later check in the group runs only while bPriceCondition is
      ' still True, so a loose-glass window triggers none of the other CustomCondition calls here.
      bPriceCondition = Not tmpWindow.CF_IsLooseGlass
      If bPriceCondition Then
        If tmpWindow.CFNotSet_IsSlidingDoor Then
          tmpWindow.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsSlidingDoor = False
        End If
        bPriceCondition = Not tmpWindow.CF_IsSlidingDoor
      End If
      If bPriceCondition Then
        If tmpWindow.CFNotSet_IsSpecialRadius Then
          tmpWindow.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsSpecialRadius = False
        End If
        bPriceCondition = Not tmpWindow.CF_IsSpecialRadius
      End If
      If bPriceCondition Then
        If tmpWindow.CFNotSet_IsVinyl Then
          tmpWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsVinyl = False
        End If
        ' Unlike the three checks above, this one isn't negated: the group needs IsVinyl to be
        ' True.
        bPriceCondition = tmpWindow.CF_IsVinyl
      End If
      If bPriceCondition Then
        If tmpWindow.CFNotSet_KVWPocketReplacement Then
          tmpWindow.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_KVWPocketReplacement = False
        End If
        ' A vinyl window without KVWPocketReplacement ends the first group False here, so the
        ' second group is tried next.
        bPriceCondition = tmpWindow.CF_KVWPocketReplacement
      End If
      ' Second group, tried only when the first failed: double-hung bay, not loose glass, and
      ' vinyl. IsVinyl may already be cached from the first group, in which case the check below
      ' makes no new call.
      If Not bPriceCondition Then
        If tmpWindow.CFNotSet_IsDoubleHungBay Then
          tmpWindow.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsDoubleHungBay = False
        End If
        bPriceCondition = tmpWindow.CF_IsDoubleHungBay
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsVinyl Then
            tmpWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsVinyl = False
          End If
          bPriceCondition = tmpWindow.CF_IsVinyl
        End If
      End If
      If Not bPriceCondition Then
        ' Third group: series 32 with the Oversized nominal size, double hung, and not loose
        ' glass. The plain field tests come first, so a window outside series 32 or not Oversized
        ' never evaluates IsDoubleHung here.
        bPriceCondition = ((tmpWindow.iSeriesID = 32) AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsDoubleHung Then
            tmpWindow.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsDoubleHung = False
          End If
          bPriceCondition = tmpWindow.CF_IsDoubleHung
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
      End If
      If Not bPriceCondition Then
        ' Same series 32 Oversized test as the group above, paired with single hung instead. The
        ' loose-glass check comes before the unit-type check here, but both must pass.
        bPriceCondition = ((tmpWindow.iSeriesID = 32) AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsSingleHung Then
            tmpWindow.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsSingleHung = False
          End If
          bPriceCondition = tmpWindow.CF_IsSingleHung
        End If
      End If
      If Not bPriceCondition Then
        ' Series 37 counterpart of the series 32 double-hung group: Oversized, double hung, not
        ' loose glass.
        bPriceCondition = ((tmpWindow.iSeriesID = 37) AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsDoubleHung Then
            tmpWindow.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsDoubleHung = False
          End If
          bPriceCondition = tmpWindow.CF_IsDoubleHung
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
      End If
      If Not bPriceCondition Then
        ' Series 37 counterpart of the series 32 single-hung group: Oversized, not loose glass,
        ' single hung.
        bPriceCondition = ((tmpWindow.iSeriesID = 37) AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsSingleHung Then
            tmpWindow.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsSingleHung = False
          End If
          bPriceCondition = tmpWindow.CF_IsSingleHung
        End If
      End If
      If Not bPriceCondition Then
        ' Series 37 casement group. The hinging answer must differ from "S" and the hinging
        ' question must be visible. AndAlso stops at the first False, so IsVisible is called only
        ' for series 37 windows with a non-"S" answer.
        bPriceCondition = (((tmpWindow.iSeriesID = 37) AndAlso _
                            (tmpWindow.QV20_Unit_HingingAnswer <> "S")) AndAlso _
                           IsVisible(tmpWindow.Q20_Unit_Hinging))
        ' The Oversized test is folded in as a second step. A False from the line above skips the
        ' size comparison, so the group still short-circuits in order.
        bPriceCondition = (bPriceCondition AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsCasement Then
            tmpWindow.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsCasement = False
          End If
          bPriceCondition = tmpWindow.CF_IsCasement
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
      End If
      If Not bPriceCondition Then
        ' Same hinging, visibility and size test as the casement group, paired with awning and not
        ' loose glass.
        bPriceCondition = (((tmpWindow.iSeriesID = 37) AndAlso _
                            (tmpWindow.QV20_Unit_HingingAnswer <> "S")) AndAlso _
                           IsVisible(tmpWindow.Q20_Unit_Hinging))
        bPriceCondition = (bPriceCondition AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsAwning Then
            tmpWindow.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsAwning = False
          End If
          bPriceCondition = tmpWindow.CF_IsAwning
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
      End If
      If Not bPriceCondition Then
        ' Series 37 group with a frame height strictly above 72: a value of 72 fails and 72.5
        ' passes. The performance answer must equal "Impact Missile D - Zone 4" exactly, with its
        ' question visible. The longer "- Not Rated" answer doesn't match this group.
        bPriceCondition = ((tmpWindow.iSeriesID = 37) AndAlso _
                           (tmpWindow.DV27_FrameHeightValue > 72))
        bPriceCondition = ((bPriceCondition AndAlso _
                            (tmpWindow.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4")) AndAlso _
                           IsVisible(tmpWindow.Q26_Performance_Performance))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsRectangle Then
            tmpWindow.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsRectangle = False
          End If
          bPriceCondition = tmpWindow.CF_IsRectangle
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsSingleHung Then
            tmpWindow.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsSingleHung = False
          End If
          bPriceCondition = tmpWindow.CF_IsSingleHung
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_KVWPocketReplacement Then
            tmpWindow.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_KVWPocketReplacement = False
          End If
          ' This group needs KVWPocketReplacement to be False, the reverse of the first group,
          ' where it had to be True.
          bPriceCondition = Not tmpWindow.CF_KVWPocketReplacement
        End If
      End If
      If Not bPriceCondition Then
        ' Series 37 Oversized single slider, not loose glass.
        bPriceCondition = ((tmpWindow.iSeriesID = 37) AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsSingleSlider Then
            tmpWindow.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsSingleSlider = False
          End If
          bPriceCondition = tmpWindow.CF_IsSingleSlider
        End If
      End If
      If Not bPriceCondition Then
        ' Series 32 Oversized picture slider, not loose glass.
        bPriceCondition = ((tmpWindow.iSeriesID = 32) AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsPictureSlider Then
            tmpWindow.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsPictureSlider = False
          End If
          bPriceCondition = tmpWindow.CF_IsPictureSlider
        End If
      End If
      If Not bPriceCondition Then
        ' Series 32 Oversized triple slider, not loose glass.
        bPriceCondition = ((tmpWindow.iSeriesID = 32) AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsTripleSlider Then
            tmpWindow.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsTripleSlider = False
          End If
          bPriceCondition = tmpWindow.CF_IsTripleSlider
        End If
      End If
      If Not bPriceCondition Then
        ' Series 32 Oversized double slider. The unit type is checked before loose glass here;
        ' since IsLooseGlass is always cached by now, the order changes no CustomCondition calls.
        bPriceCondition = ((tmpWindow.iSeriesID = 32) AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsDoubleSlider Then
            tmpWindow.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsDoubleSlider = False
          End If
          bPriceCondition = tmpWindow.CF_IsDoubleSlider
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
      End If
      If Not bPriceCondition Then
        ' Series 37 awning group for an above-29.5 frame height (30 passes, 29.5 fails) with the
        ' frame height field visible. It also needs the "Impact Missile D - Zone 4 - Not Rated"
        ' performance answer with its question visible, and a visible hinging answer other than
        ' "S". The three statements chain by AndAlso, so each IsVisible call runs only while the
        ' earlier parts hold.
        bPriceCondition = (((tmpWindow.iSeriesID = 37) AndAlso _
                            (tmpWindow.DV27_FrameHeightValue > 29.5)) AndAlso _
                           IsVisible(tmpWindow.D27_FrameHeightFree))
        bPriceCondition = ((bPriceCondition AndAlso _
                            (tmpWindow.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated")) AndAlso _
                           IsVisible(tmpWindow.Q26_Performance_Performance))
        bPriceCondition = ((bPriceCondition AndAlso _
                            (tmpWindow.QV20_Unit_HingingAnswer <> "S")) AndAlso _
                           IsVisible(tmpWindow.Q20_Unit_Hinging))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsAwning Then
            tmpWindow.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsAwning = False
          End If
          bPriceCondition = tmpWindow.CF_IsAwning
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
      End If
      If Not bPriceCondition Then
        ' Series 32 Oversized single slider, not loose glass; the series 37 version is tested in
        ' an earlier group.
        bPriceCondition = ((tmpWindow.iSeriesID = 32) AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsSingleSlider Then
            tmpWindow.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsSingleSlider = False
          End If
          bPriceCondition = tmpWindow.CF_IsSingleSlider
        End If
      End If
      If Not bPriceCondition Then
        ' Series 37 Oversized double-hung studio, not loose glass.
        bPriceCondition = ((tmpWindow.iSeriesID = 37) AndAlso _
                           (tmpWindow.QV17_Unit_NominalSizeAnswer = "Oversized"))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsDoubleHungStudio Then
            tmpWindow.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsDoubleHungStudio = False
          End If
          bPriceCondition = tmpWindow.CF_IsDoubleHungStudio
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
      End If
      If Not bPriceCondition Then
        ' Same shape as the "Impact Missile D - Zone 4" group, for the "High Velocity Hurricane
        ' Zone" answer: height above 72, question visible, not loose glass, rectangle, single hung
        ' and not KVWPocketReplacement.
        bPriceCondition = ((tmpWindow.iSeriesID = 37) AndAlso _
                           (tmpWindow.DV27_FrameHeightValue > 72))
        bPriceCondition = ((bPriceCondition AndAlso _
                            (tmpWindow.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone")) AndAlso _
                           IsVisible(tmpWindow.Q26_Performance_Performance))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsRectangle Then
            tmpWindow.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsRectangle = False
          End If
          bPriceCondition = tmpWindow.CF_IsRectangle
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsSingleHung Then
            tmpWindow.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsSingleHung = False
          End If
          bPriceCondition = tmpWindow.CF_IsSingleHung
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_KVWPocketReplacement Then
            tmpWindow.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_KVWPocketReplacement = False
          End If
          bPriceCondition = Not tmpWindow.CF_KVWPocketReplacement
        End If
      End If
      If Not bPriceCondition Then
        ' Last of the eighteen groups, for the "High Velocity Hurricane Zone - Not Rated" answer.
        ' After it, bPriceCondition is True exactly when some group matched, and every group
        ' requires the window not to be loose glass.
        bPriceCondition = ((tmpWindow.iSeriesID = 37) AndAlso _
                           (tmpWindow.DV27_FrameHeightValue > 72))
        bPriceCondition = ((bPriceCondition AndAlso _
                            (tmpWindow.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated")) AndAlso _
                           IsVisible(tmpWindow.Q26_Performance_Performance))
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseGlass Then
            tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseGlass = False
          End If
          bPriceCondition = Not tmpWindow.CF_IsLooseGlass
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsRectangle Then
            tmpWindow.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsRectangle = False
          End If
          bPriceCondition = tmpWindow.CF_IsRectangle
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsSingleHung Then
            tmpWindow.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsSingleHung = False
          End If
          bPriceCondition = tmpWindow.CF_IsSingleHung
        End If
        If bPriceCondition Then
          If tmpWindow.CFNotSet_KVWPocketReplacement Then
            tmpWindow.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_KVWPocketReplacement = False
          End If
          bPriceCondition = Not tmpWindow.CF_KVWPocketReplacement
        End If
      End If
      If bPriceCondition Then
        ' Whichever group matched, the base price is the same ReturnKVWPocketReplacementChargeUI
        ' custom value, and the UI figure is a copy of it. When no group matched, this block
        ' writes nothing, so Base Price keeps whatever the container already held.
        VAR_LocalBasePricePerUnit = CustomValue("ReturnKVWPocketReplacementChargeUI", New CustomPricingValueParam(oPrevUnitPriceMod, m_iPriceBookID))
        VAR_LocalBasePricePerUnitUI = VAR_LocalBasePricePerUnit
        oPrevUnitPriceMod.SetPriceModValue("Base Price", VAR_LocalBasePricePerUnit)
        ' Logs the Base Price mod against this window's index with the fixed number 87173; each of
        ' the later blocks passes its own fixed number.
        AddPricingHistory("Base Price", VAR_LocalBasePricePerUnit, windowCtr, -1, -1, -1, "=", 87173, VAR_LocalBasePricePerUnitUI, False)
      End If
      'Add the price of Interior Door Panel
      If tmpWindow.CFNotSet_IsCompleteUnit Then
        ' Panel block: the condition is complete unit AND interior door, OR interior door AND
        ' loose sash. IsCompleteUnit is tested unconditionally, so it is cached for every window
        ' after this point.
        tmpWindow.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
        tmpWindow.CFNotSet_IsCompleteUnit = False
      End If
      bPriceCondition = tmpWindow.CF_IsCompleteUnit
      If bPriceCondition Then
        If tmpWindow.CFNotSet_IsInteriorDoor Then
          tmpWindow.CF_IsInteriorDoor = CustomCondition("IsInteriorDoor", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsInteriorDoor = False
        End If
        bPriceCondition = tmpWindow.CF_IsInteriorDoor
      End If
      ' For a complete unit that isn't an interior door, this branch still runs. IsInteriorDoor is
      ' already cached False, so it fails without a new call. Either way, IsInteriorDoor is
      ' evaluated for every window in this block.
      If Not bPriceCondition Then
        If tmpWindow.CFNotSet_IsInteriorDoor Then
          tmpWindow.CF_IsInteriorDoor = CustomCondition("IsInteriorDoor", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsInteriorDoor = False
        End If
        bPriceCondition = tmpWindow.CF_IsInteriorDoor
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseSash Then
            tmpWindow.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseSash = False
          End If
          bPriceCondition = tmpWindow.CF_IsLooseSash
        End If
      End If
      If bPriceCondition Then
        ' Written as the "Panel(s)" mod with history number 87174; nothing is written when the
        ' condition is False.
        VAR_LocalBasePricePerUnit = CustomValue("GetInteriorDoorPanel", New CustomPricingValueParam(oPrevUnitPriceMod, m_iPriceBookID))
        VAR_LocalBasePricePerUnitUI = VAR_LocalBasePricePerUnit
        oPrevUnitPriceMod.SetPriceModValue("Panel(s)", VAR_LocalBasePricePerUnit)
        AddPricingHistory("Panel(s)", VAR_LocalBasePricePerUnit, windowCtr, -1, -1, -1, "=", 87174, VAR_LocalBasePricePerUnitUI, False)
      End If
      'Add the price of InteriorDoor Frame
      If tmpWindow.CFNotSet_IsCompleteUnit Then
        ' Frame block mirrors the panel block with IsLooseFrame in place of IsLooseSash.
        ' IsCompleteUnit and IsInteriorDoor were both evaluated in the panel block whatever its
        ' outcome, so only IsLooseFrame can add a CustomCondition call here.
        tmpWindow.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
        tmpWindow.CFNotSet_IsCompleteUnit = False
      End If
      bPriceCondition = tmpWindow.CF_IsCompleteUnit
      If bPriceCondition Then
        If tmpWindow.CFNotSet_IsInteriorDoor Then
          tmpWindow.CF_IsInteriorDoor = CustomCondition("IsInteriorDoor", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsInteriorDoor = False
        End If
        bPriceCondition = tmpWindow.CF_IsInteriorDoor
      End If
      If Not bPriceCondition Then
        If tmpWindow.CFNotSet_IsInteriorDoor Then
          tmpWindow.CF_IsInteriorDoor = CustomCondition("IsInteriorDoor", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsInteriorDoor = False
        End If
        bPriceCondition = tmpWindow.CF_IsInteriorDoor
        If bPriceCondition Then
          If tmpWindow.CFNotSet_IsLooseFrame Then
            tmpWindow.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
            tmpWindow.CFNotSet_IsLooseFrame = False
          End If
          bPriceCondition = tmpWindow.CF_IsLooseFrame
        End If
      End If
      If bPriceCondition Then
        ' Written as the "Frame" mod from the GetInteriorDoorFrame custom value, with history
        ' number 87175.
        VAR_LocalBasePricePerUnit = CustomValue("GetInteriorDoorFrame", New CustomPricingValueParam(oPrevUnitPriceMod, m_iPriceBookID))
        VAR_LocalBasePricePerUnitUI = VAR_LocalBasePricePerUnit
        oPrevUnitPriceMod.SetPriceModValue("Frame", VAR_LocalBasePricePerUnit)
        AddPricingHistory("Frame", VAR_LocalBasePricePerUnit, windowCtr, -1, -1, -1, "=", 87175, VAR_LocalBasePricePerUnitUI, False)
      End If
      If tmpWindow.CFNotSet_IsLooseScreen Then
        ' Loose-part check: loose screen, loose grille, loose combination, loose glass, then loose
        ' jambliner. The first True ends the chain, and later conditions aren't evaluated.
        ' IsLooseGlass needs no new call, since it was cached at the start of the window.
        tmpWindow.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
        tmpWindow.CFNotSet_IsLooseScreen = False
      End If
      bPriceCondition = tmpWindow.CF_IsLooseScreen
      If Not bPriceCondition Then
        If tmpWindow.CFNotSet_IsLooseGrille Then
          tmpWindow.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsLooseGrille = False
        End If
        bPriceCondition = tmpWindow.CF_IsLooseGrille
      End If
      If Not bPriceCondition Then
        If tmpWindow.CFNotSet_IsLooseCombination Then
          tmpWindow.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsLooseCombination = False
        End If
        bPriceCondition = tmpWindow.CF_IsLooseCombination
      End If
      If Not bPriceCondition Then
        If tmpWindow.CFNotSet_IsLooseGlass Then
          tmpWindow.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsLooseGlass = False
        End If
        bPriceCondition = tmpWindow.CF_IsLooseGlass
      End If
      If Not bPriceCondition Then
        If tmpWindow.CFNotSet_IsLooseJambliner Then
          tmpWindow.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPrevUnitPriceMod, m_iPriceBookID))
          tmpWindow.CFNotSet_IsLooseJambliner = False
        End If
        bPriceCondition = tmpWindow.CF_IsLooseJambliner
      End If
      If bPriceCondition Then
        ' Sets Base Price to 0 after the first base-price block, so for a loose part this is the
        ' window's last Base Price write, and a history entry with number 86760 follows any
        ' earlier Base Price entry. A loose-glass window can't match the first block, but that
        ' block's conditions don't exclude loose screens, grilles, combinations or jamb liners.
        VAR_LocalBasePricePerUnit = 0
        VAR_LocalBasePricePerUnitUI = VAR_LocalBasePricePerUnit
        oPrevUnitPriceMod.SetPriceModValue("Base Price", VAR_LocalBasePricePerUnit)
        AddPricingHistory("Base Price", VAR_LocalBasePricePerUnit, windowCtr, -1, -1, -1, "=", 86760, VAR_LocalBasePricePerUnitUI, False)
      End If
    Next windowCtr
    'END For/Next Windows Loop
  End Sub

End Class
