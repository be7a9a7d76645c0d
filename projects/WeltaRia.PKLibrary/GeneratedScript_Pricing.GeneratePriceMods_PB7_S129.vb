' Applies eleven price rules, numbered 86327 through 86337, to each window counted by
' iWindowCount, changing that window's price mod container in place. For window index x the code
' pairs item x of m_lUnitPriceMods with lWinInfos(x), so these collections must line up by index.
' Each rule first tests series 32 together with radius or shape, the nominal size answer, the
' glass answer and question visibility. It then chains custom conditions that are computed at most
' once per window and cached on the window info, and some rules fall back to one or two
' alternative condition sets. A rule that passes looks up a value by name and either overwrites
' "Insulated Glass Deduct" or adds to "Base Price", then logs the change through
' AddPricingHistory.
Imports WeltaRia.Data
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
	Inherits NonCS_Pricing

#Region " Price Array Calculations "

       ''' <summary>
       ''' Windows 0 to iWindowCount - 1 and window sets 0 to iWindowsetCount - 1 are indexed
       ''' directly, so neither count may exceed the length of the arrays read with it (lWinInfos,
       ''' lGaInfos, lWsInfos). An overrun raises IndexOutOfRangeException partway through, after
       ''' earlier windows have already been repriced. A count of zero or less does no work.
       ''' </summary>
       <JitInPKCaching()> _
Private Sub GeneratePriceMods_PB7_S129(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())

           ' Always holds the same number as defaultDim_Dimension. It is the looked-up amount
           ' passed to AddPricingHistory, kept apart from the resulting mod value.
           Dim Default_Dimension As Single
           ' Receives the result of the most recent DimensionalLookup. Each passing rule assigns
           ' it before using it, so no value carries over from one rule to the next.
           Dim defaultDim_Dimension As Single
           Dim x As Integer
           ' Starts as Nothing and is reassigned only when the search below finds a window set
           ' that contains the current window.
           Dim ws As WindowSetInfo_PB7 = Nothing
           Dim ga As GrilleAppInfo_PB7
           Dim wsi As Integer
           ' Gate for the current rule. Every rule block begins by assigning it unconditionally
           ' from its base test, so the previous rule's result never leaks in. Within a rule, each
           ' step reads and narrows the value left by the step before.
           Dim fExecute As Boolean
           ' Every GetPriceModValue, SetPriceModValue and CustomCondition call for the window goes
           ' through this container, so a change made by one rule is what the later rules see.
           Dim cont As NonCS_Pricing.PriceModContainer
           Dim winInfo As WindowInfo_PB7
           ' Working copy of "Base Price" for the additive rules: it is read, increased, written
           ' back and then logged.
           Dim defaultValue As Single

           ' One pass per window. All eleven rules run for the window in the order written, and
           ' their order matters because the overwriting rules replace one another's results.
           For x = 0 To iWindowCount - 1
               ' The container, the window info and the grille info all come from index x, so the
               ' collections must share one order. A mismatch would price one window with another
               ' window's answers.
               cont = m_lUnitPriceMods.Item(x)
               winInfo = lWinInfos(x)
               ga = lGaInfos(x)

               ' Linear search over the window sets. Exit For keeps the first set that contains
               ' the window, so when a window is listed in two sets the lower index wins.
               For wsi = 0 To iWindowsetCount - 1
                   ' The CType to ArrayList succeeds only when Windows is an ArrayList or Nothing;
                   ' any other type raises InvalidCastException. A Nothing list raises
                   ' NullReferenceException at Contains.
                   If CType(lWsInfos(wsi).windowSet.Windows, ArrayList).Contains(winInfo.oWindow) Then
                       ws = lWsInfos(wsi)
                       Exit For
                   End If
               Next

#Region " Window Lookup "

#Region " Window Lookup Dimensions of Latitude SHT Insulated Glass Radius"

#Region " Latitude SHT Insulated Glass Radius: 86327->Deduct Glass Cost "

               ' Rule 86327, first set: series 32, radius, a nominal size that is not "Oversized",
               ' and a visible nominal size question. Every rule and alternative here requires
               ' series 32 before any CustomCondition call, so a window of another series triggers
               ' no custom evaluation and gets no price change. If the size answer is Nothing, VB
               ' string comparison treats it as empty, so it counts as not oversized.
               If ((winInfo.iSeriesID = 32) AndAlso (winInfo.bIsRadius = True) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")) AndAlso (IsVisible(winInfo.Q17_Unit_NominalSize))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   ' Lazy per-window cache. CustomCondition runs only while the CFNotSet flag is
                   ' still True; the flag is then cleared, so later rules for this window reuse
                   ' CF_IsLooseFrame instead of calling again. Because the check sits behind
                   ' fExecute, a window whose earlier tests failed never computes the condition
                   ' here, and a later rule computes it on first need.
                   If winInfo.CFNotSet_IsLooseFrame Then
                       winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseFrame = False
                   End If
                   ' The first set requires a loose frame. If it is false, the transom and pocket
                   ' replacement steps below are skipped and the alternative set is tried.
                   fExecute = winInfo.CF_IsLooseFrame
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsSingleHungTransom Then
                       winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsSingleHungTransom = False
                   End If
                   fExecute = winInfo.CF_IsSingleHungTransom
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   ' The cached value is inverted, so a pocket replacement window fails this set.
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               ' Runs only when the first set failed, which makes the rule an OR of the two sets.
               ' Example: a window whose IsLooseFrame is False fails the first set, but can still
               ' pass here with a visible "No Glass" answer and a single hung transom.
               If Not fExecute Then
                   ' The base test is repeated because the custom steps above overwrote fExecute,
                   ' which no longer says whether the series, radius and size tests passed.
                   If ((winInfo.iSeriesID = 32) AndAlso (winInfo.bIsRadius = True) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")) AndAlso (IsVisible(winInfo.Q17_Unit_NominalSize))) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   ' This set replaces the loose frame requirement with a visible "No Glass"
                   ' answer.
                   If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If fExecute Then
                       ' IsSingleHungTransom may already be cached by the first set, but only if
                       ' IsLooseFrame was True there. When IsLooseFrame was False that call never
                       ' ran, so this guard makes the first evaluation happen now.
                       If winInfo.CFNotSet_IsSingleHungTransom Then
                           winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsSingleHungTransom = False
                       End If
                       fExecute = winInfo.CF_IsSingleHungTransom
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_KVWPocketReplacement Then
                           winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_KVWPocketReplacement = False
                       End If
                       fExecute = Not winInfo.CF_KVWPocketReplacement
                   End If
               End If

               If fExecute Then
                   ' The value for the containing unit is looked up under
                   ' "LatitudeSHTRadiusInsDeduct" with the default dimension set, the RoundDim
                   ' option and 0 as the last argument. The number returned is used unchanged,
                   ' with no sign flip.
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeSHTRadiusInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' Additive rule: the looked-up value is added to the current Base Price
                       ' whatever its sign, so any reduction has to come from a negative lookup
                       ' result. Example: a Base Price of 300 and a lookup of -45 give 255, which
                       ' is written back. Base Price may already include additions from earlier
                       ' rules for this window.
                       defaultValue = cont.GetPriceModValue("Base Price")
                       defaultValue = defaultValue + defaultDim_Dimension
                       cont.SetPriceModValue("Base Price", defaultValue)

                   ' Logs the new Base Price (255 in the example), the window index, the "+"
                   ' operation, the rule number and the looked-up amount (-45). The history
                   ' therefore records both the result and the step that produced it.
                   AddPricingHistory("Base Price", defaultValue, x, -1, -1, -1, "+", 86327, Default_Dimension, False)
               End If

#End Region

#Region " Latitude SHT Insulated Glass Radius: 86328"

               ' Rule 86328 uses the same series, radius and size test as 86327 but drops the
               ' nominal size visibility check, so it can pass while that question is hidden.
               If ((winInfo.iSeriesID = 32) AndAlso (winInfo.bIsRadius = True) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               ' Needs the glass answer to be "Insulated" and its question visible. A hidden
               ' question fails the rule even when its stored answer is "Insulated".
               If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseGlass Then
                       winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseGlass = False
                   End If
                   ' Inverted, so a loose glass window is excluded.
                   fExecute = Not winInfo.CF_IsLooseGlass
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsSwingingDoorTransom Then
                       winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsSwingingDoorTransom = False
                   End If
                   ' Requires a swinging door transom, where 86327 required a single hung one.
                   ' Rule 86329 reads the same cached answer for this window.
                   fExecute = winInfo.CF_IsSwingingDoorTransom
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               If fExecute Then
                   ' The same "LatitudeXDTRadiusInsDeduct" lookup is added to Base Price by 86329;
                   ' here it is stored directly.
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeXDTRadiusInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' Overwriting rule: "Insulated Glass Deduct" is set to the looked-up value
                       ' and any earlier value is discarded. When several overwriting rules pass
                       ' for one window, the last one in order wins. Example: if 86328 stores 20
                       ' and 86334 later passes with 35, the mod ends at 35.
                       cont.SetPriceModValue("Insulated Glass Deduct", defaultDim_Dimension)

                   ' For "=" rules, the logged value and the looked-up amount are the same number.
                   AddPricingHistory("Insulated Glass Deduct", defaultDim_Dimension, x, -1, -1, -1, "=", 86328, Default_Dimension, False)
               End If

#End Region

#Region " Latitude SHT Insulated Glass Radius: 86329"

               ' Rule 86329, first set: a loose frame, a swinging door transom and no pocket
               ' replacement, with no glass test at all.
               If ((winInfo.iSeriesID = 32) AndAlso (winInfo.bIsRadius = True) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseFrame Then
                       winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseFrame = False
                   End If
                   fExecute = winInfo.CF_IsLooseFrame
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsSwingingDoorTransom Then
                       winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsSwingingDoorTransom = False
                   End If
                   fExecute = winInfo.CF_IsSwingingDoorTransom
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               ' Alternative for 86329: a visible "No Glass" answer replaces the loose frame
               ' requirement, while the swinging door transom and pocket replacement checks
               ' remain.
               If Not fExecute Then
                   If ((winInfo.iSeriesID = 32) AndAlso (winInfo.bIsRadius = True) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsSwingingDoorTransom Then
                           winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsSwingingDoorTransom = False
                       End If
                       fExecute = winInfo.CF_IsSwingingDoorTransom
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_KVWPocketReplacement Then
                           winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_KVWPocketReplacement = False
                       End If
                       fExecute = Not winInfo.CF_KVWPocketReplacement
                   End If
               End If

               If fExecute Then
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeXDTRadiusInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' Adds the lookup that 86328 may already have stored in "Insulated Glass
                       ' Deduct". Nothing in the tests here stops both rules from passing for one
                       ' window, in which case one writes the deduct mod and this one adds to Base
                       ' Price.
                       defaultValue = cont.GetPriceModValue("Base Price")
                       defaultValue = defaultValue + defaultDim_Dimension
                       cont.SetPriceModValue("Base Price", defaultValue)

                   AddPricingHistory("Base Price", defaultValue, x, -1, -1, -1, "+", 86329, Default_Dimension, False)
               End If

#End Region

#End Region

#Region " Window Lookup Dimensions of Latitude DHG EO Insulated Glass"

#Region " Latitude DHG EO Insulated Glass: 86330"

               ' Rule 86330 tests the equal-opening double hung shape instead of the radius flag,
               ' along with series 32 and a size that is not "Oversized".
               If ((winInfo.iShape = WindowTypes.shDoubleHung_EqualOpening) AndAlso (winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   ' Requires a double hung transom; 86331 reuses this cached answer.
                   If winInfo.CFNotSet_IsDoubleHungTransom Then
                       winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsDoubleHungTransom = False
                   End If
                   fExecute = winInfo.CF_IsDoubleHungTransom
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseGlass Then
                       winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseGlass = False
                   End If
                   fExecute = Not winInfo.CF_IsLooseGlass
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               If fExecute Then
                   ' Looks up "LatitudeDHGEOInsDeduct", the same name that 86331 adds to Base
                   ' Price.
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeDHGEOInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' Overwrites the deduct mod. Rule 86332 below tests the same shape, series
                       ' and size, so a window that passes both ends up with 86332's value.
                       cont.SetPriceModValue("Insulated Glass Deduct", defaultDim_Dimension)

                   AddPricingHistory("Insulated Glass Deduct", defaultDim_Dimension, x, -1, -1, -1, "=", 86330, Default_Dimension, False)
               End If

#End Region

#Region " Latitude DHG EO Insulated Glass: 86331"

               ' Rule 86331: its first set checks the double hung transom before the loose frame.
               ' IsDoubleHungTransom is therefore computed here first whenever 86330 stopped
               ' before reaching it.
               If ((winInfo.iShape = WindowTypes.shDoubleHung_EqualOpening) AndAlso (winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsDoubleHungTransom Then
                       winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsDoubleHungTransom = False
                   End If
                   fExecute = winInfo.CF_IsDoubleHungTransom
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseFrame Then
                       winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseFrame = False
                   End If
                   fExecute = winInfo.CF_IsLooseFrame
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               ' Alternative: a visible "No Glass" answer with a double hung transom and no pocket
               ' replacement; the loose frame requirement is dropped.
               If Not fExecute Then
                   If ((winInfo.iShape = WindowTypes.shDoubleHung_EqualOpening) AndAlso (winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsDoubleHungTransom Then
                           winInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsDoubleHungTransom = False
                       End If
                       fExecute = winInfo.CF_IsDoubleHungTransom
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_KVWPocketReplacement Then
                           winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_KVWPocketReplacement = False
                       End If
                       fExecute = Not winInfo.CF_KVWPocketReplacement
                   End If
               End If

               If fExecute Then
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeDHGEOInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' Adds the "LatitudeDHGEOInsDeduct" value to Base Price, on top of any
                       ' additions the earlier rules made for this window.
                       defaultValue = cont.GetPriceModValue("Base Price")
                       defaultValue = defaultValue + defaultDim_Dimension
                       cont.SetPriceModValue("Base Price", defaultValue)

                   AddPricingHistory("Base Price", defaultValue, x, -1, -1, -1, "+", 86331, Default_Dimension, False)
               End If

#End Region

#End Region

#Region " Window Lookup Dimensions of Latitude SH Insulated Glass"

#Region " Latitude SH Insulated Glass: 86332"

               ' Rule 86332 uses the same equal-opening double hung shape test as 86330, so the
               ' shape gate alone does not separate the two; the transom conditions below do.
               If ((winInfo.iShape = WindowTypes.shDoubleHung_EqualOpening) AndAlso (winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseGlass Then
                       winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseGlass = False
                   End If
                   ' Loose glass excludes the rule in both of its condition sets.
                   fExecute = Not winInfo.CF_IsLooseGlass
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsSingleHungTransom Then
                       winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsSingleHungTransom = False
                   End If
                   ' Requires a single hung transom; the cached answer is shared with 86327 and
                   ' 86333.
                   fExecute = winInfo.CF_IsSingleHungTransom
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               ' Alternative with identical custom checks but a visible "Single Glazed" answer, so
               ' the rule covers both "Insulated" and "Single Glazed" windows.
               If Not fExecute Then
                   If ((winInfo.iShape = WindowTypes.shDoubleHung_EqualOpening) AndAlso (winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "Single Glazed") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsLooseGlass Then
                           winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsLooseGlass = False
                       End If
                       fExecute = Not winInfo.CF_IsLooseGlass
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsSingleHungTransom Then
                           winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsSingleHungTransom = False
                       End If
                       fExecute = winInfo.CF_IsSingleHungTransom
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_KVWPocketReplacement Then
                           winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_KVWPocketReplacement = False
                       End If
                       fExecute = Not winInfo.CF_KVWPocketReplacement
                   End If
               End If

               If fExecute Then
                   ' Looks up "LatitudeSHGEOInsDeduct"; 86333 adds the same lookup to Base Price.
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeSHGEOInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' Writes "Insulated Glass Deduct" even when the rule passed through its
                       ' "Single Glazed" set.
                       cont.SetPriceModValue("Insulated Glass Deduct", defaultDim_Dimension)

                   AddPricingHistory("Insulated Glass Deduct", defaultDim_Dimension, x, -1, -1, -1, "=", 86332, Default_Dimension, False)
               End If

#End Region

#Region " Latitude SH Insulated Glass: 86333"

               ' Rule 86333: same shape gate as the previous rule; the first set needs a loose
               ' frame and a single hung transom.
               If ((winInfo.iShape = WindowTypes.shDoubleHung_EqualOpening) AndAlso (winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseFrame Then
                       winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseFrame = False
                   End If
                   fExecute = winInfo.CF_IsLooseFrame
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsSingleHungTransom Then
                       winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsSingleHungTransom = False
                   End If
                   fExecute = winInfo.CF_IsSingleHungTransom
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               ' Alternative: a visible "No Glass" answer, a single hung transom and no pocket
               ' replacement.
               If Not fExecute Then
                   If ((winInfo.iShape = WindowTypes.shDoubleHung_EqualOpening) AndAlso (winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsSingleHungTransom Then
                           winInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsSingleHungTransom = False
                       End If
                       fExecute = winInfo.CF_IsSingleHungTransom
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_KVWPocketReplacement Then
                           winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_KVWPocketReplacement = False
                       End If
                       fExecute = Not winInfo.CF_KVWPocketReplacement
                   End If
               End If

               If fExecute Then
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeSHGEOInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' The additive rules stack. Example: if 86327, 86331 and 86333 pass with
                       ' lookups a, b and c, Base Price ends at its starting value plus a + b + c,
                       ' with three history entries.
                       defaultValue = cont.GetPriceModValue("Base Price")
                       defaultValue = defaultValue + defaultDim_Dimension
                       cont.SetPriceModValue("Base Price", defaultValue)

                   AddPricingHistory("Base Price", defaultValue, x, -1, -1, -1, "+", 86333, Default_Dimension, False)
               End If

#End Region

#End Region

#Region " Window Lookup Dimensions of Latitude SPT Insulated Glass Radius"

#Region " Latitude SPT Insulated Glass Radius: 86334"

               ' Rule 86334 returns to the radius test used by 86328, again without the nominal
               ' size visibility check, and then requires a visible "Insulated" answer.
               If ((winInfo.iSeriesID = 32) AndAlso (winInfo.bIsRadius = True) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseGlass Then
                       winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseGlass = False
                   End If
                   fExecute = Not winInfo.CF_IsLooseGlass
               End If

               If fExecute Then
                   ' Requires a sliding door transom; 86335 reuses this cached answer.
                   If winInfo.CFNotSet_IsSlidingDoorTransom Then
                       winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsSlidingDoorTransom = False
                   End If
                   fExecute = winInfo.CF_IsSlidingDoorTransom
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               If fExecute Then
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeSPTRadiusInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' Stores the "LatitudeSPTRadiusInsDeduct" lookup. Running after 86328,
                       ' 86330 and 86332, it replaces any value they set, and 86336 replaces it in
                       ' turn if that rule passes.
                       cont.SetPriceModValue("Insulated Glass Deduct", defaultDim_Dimension)

                   AddPricingHistory("Insulated Glass Deduct", defaultDim_Dimension, x, -1, -1, -1, "=", 86334, Default_Dimension, False)
               End If

#End Region

#Region " Latitude SPT Insulated Glass Radius: 86335"

               ' Rule 86335, first set: a loose frame plus a sliding door transom, with no glass
               ' test.
               If ((winInfo.iSeriesID = 32) AndAlso (winInfo.bIsRadius = True) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseFrame Then
                       winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseFrame = False
                   End If
                   fExecute = winInfo.CF_IsLooseFrame
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsSlidingDoorTransom Then
                       winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsSlidingDoorTransom = False
                   End If
                   fExecute = winInfo.CF_IsSlidingDoorTransom
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               ' Alternative: a visible "No Glass" answer with a sliding door transom and no
               ' pocket replacement.
               If Not fExecute Then
                   If ((winInfo.iSeriesID = 32) AndAlso (winInfo.bIsRadius = True) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsSlidingDoorTransom Then
                           winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsSlidingDoorTransom = False
                       End If
                       fExecute = winInfo.CF_IsSlidingDoorTransom
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_KVWPocketReplacement Then
                           winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_KVWPocketReplacement = False
                       End If
                       fExecute = Not winInfo.CF_KVWPocketReplacement
                   End If
               End If

               If fExecute Then
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeSPTRadiusInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' Adds the same "LatitudeSPTRadiusInsDeduct" value to Base Price.
                       defaultValue = cont.GetPriceModValue("Base Price")
                       defaultValue = defaultValue + defaultDim_Dimension
                       cont.SetPriceModValue("Base Price", defaultValue)

                   AddPricingHistory("Base Price", defaultValue, x, -1, -1, -1, "+", 86335, Default_Dimension, False)
               End If

#End Region

#End Region

#Region " Window Lookup Dimensions of Latitude SSL Insulated Glass"

#Region " Latitude SSL Insulated Glass: 86336"

               ' Rule 86336 checks only series 32 and a size that is not "Oversized". Neither
               ' shape nor radius is tested, so any series 32 window can reach its custom checks.
               If ((winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseFrameOrSash Then
                       winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseFrameOrSash = False
                   End If
                   ' Excluded when IsLooseFrameOrSash holds. This is a cached condition separate
                   ' from IsLooseFrame and IsLooseSash, each of which is evaluated on its own.
                   fExecute = Not winInfo.CF_IsLooseFrameOrSash
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseGlass Then
                       winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseGlass = False
                   End If
                   fExecute = Not winInfo.CF_IsLooseGlass
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsSingleSlider Then
                       winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsSingleSlider = False
                   End If
                   ' Requires a single slider; 86337 checks this cached answer in all three of its
                   ' sets.
                   fExecute = winInfo.CF_IsSingleSlider
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               ' Alternative: the same four custom checks, but with a visible "Single Glazed"
               ' answer in place of "Insulated".
               If Not fExecute Then
                   If ((winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "Single Glazed") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsLooseFrameOrSash Then
                           winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsLooseFrameOrSash = False
                       End If
                       fExecute = Not winInfo.CF_IsLooseFrameOrSash
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsLooseGlass Then
                           winInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsLooseGlass = False
                       End If
                       fExecute = Not winInfo.CF_IsLooseGlass
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsSingleSlider Then
                           winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsSingleSlider = False
                       End If
                       fExecute = winInfo.CF_IsSingleSlider
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_KVWPocketReplacement Then
                           winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_KVWPocketReplacement = False
                       End If
                       fExecute = Not winInfo.CF_KVWPocketReplacement
                   End If
               End If

               If fExecute Then
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeSSLInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' This is the last overwriting rule for the window, so when it passes, its
                       ' "LatitudeSSLInsDeduct" value is the final "Insulated Glass Deduct".
                       cont.SetPriceModValue("Insulated Glass Deduct", defaultDim_Dimension)

                   AddPricingHistory("Insulated Glass Deduct", defaultDim_Dimension, x, -1, -1, -1, "=", 86336, Default_Dimension, False)
               End If

#End Region

#Region " Latitude SSL Insulated Glass: 86337"

               ' Rule 86337 tries three condition sets in order. The first needs a loose frame and
               ' a single slider and does not test the glass answer.
               If ((winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                   fExecute = True
               Else
                   fExecute = False
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsLooseFrame Then
                       winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsLooseFrame = False
                   End If
                   fExecute = winInfo.CF_IsLooseFrame
               End If

               If fExecute Then
                   If winInfo.CFNotSet_IsSingleSlider Then
                       winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_IsSingleSlider = False
                   End If
                   fExecute = winInfo.CF_IsSingleSlider
               End If

               If fExecute Then
                   If winInfo.CFNotSet_KVWPocketReplacement Then
                       winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                       winInfo.CFNotSet_KVWPocketReplacement = False
                   End If
                   fExecute = Not winInfo.CF_KVWPocketReplacement
               End If

               ' Second set, tried when the first failed: a visible "Insulated" answer with a
               ' loose sash, a single slider and no pocket replacement.
               If Not fExecute Then
                   If ((winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsLooseSash Then
                           winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsLooseSash = False
                       End If
                       ' Only 86337 asks IsLooseSash, so the CustomCondition call for it happens
                       ' in this rule or not at all for this window.
                       fExecute = winInfo.CF_IsLooseSash
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsSingleSlider Then
                           winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsSingleSlider = False
                       End If
                       fExecute = winInfo.CF_IsSingleSlider
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_KVWPocketReplacement Then
                           winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_KVWPocketReplacement = False
                       End If
                       fExecute = Not winInfo.CF_KVWPocketReplacement
                   End If
               End If

               ' Third set, reached only when the first two failed: a visible "Single Glazed"
               ' answer with the same loose sash, single slider and pocket replacement checks.
               ' Because the glass answer is compared with two different strings, the second and
               ' third sets never pass for the same window.
               If Not fExecute Then
                   If ((winInfo.iSeriesID = 32) AndAlso (Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized"))) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If (fExecute) AndAlso (winInfo.QV23_Glass_GlassAnswer = "Single Glazed") AndAlso (IsVisible(winInfo.Q23_Glass_Glass)) Then
                       fExecute = True
                   Else
                       fExecute = False
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsLooseSash Then
                           winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsLooseSash = False
                       End If
                       fExecute = winInfo.CF_IsLooseSash
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_IsSingleSlider Then
                           winInfo.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_IsSingleSlider = False
                       End If
                       fExecute = winInfo.CF_IsSingleSlider
                   End If

                   If fExecute Then
                       If winInfo.CFNotSet_KVWPocketReplacement Then
                           winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(cont, m_iPriceBookID))
                           winInfo.CFNotSet_KVWPocketReplacement = False
                       End If
                       fExecute = Not winInfo.CF_KVWPocketReplacement
                   End If
               End If

               If fExecute Then
                   defaultDim_Dimension = DimensionalLookup(cont.ContainingUnit, Nothing, DimensionSets.dsDefault, False, RoundFirst.RoundDim, "LatitudeSSLInsDeduct", 0)
                   Default_Dimension = defaultDim_Dimension
                       ' Final additive rule: Base Price gains the "LatitudeSSLInsDeduct" value
                       ' after all earlier additions for this window.
                       defaultValue = cont.GetPriceModValue("Base Price")
                       defaultValue = defaultValue + defaultDim_Dimension
                       cont.SetPriceModValue("Base Price", defaultValue)

                   ' Each rule logs at most once per window, so one window can add up to eleven
                   ' history entries in a single call.
                   AddPricingHistory("Base Price", defaultValue, x, -1, -1, -1, "+", 86337, Default_Dimension, False)
               End If

#End Region

#End Region

#End Region

           Next

       End Sub

#End Region

   End Class
