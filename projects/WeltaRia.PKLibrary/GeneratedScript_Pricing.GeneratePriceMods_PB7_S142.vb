' Applies a fixed sequence of price-modifier rules to every window in a wrapping. Most rules build
' up the "Interior Laminate" modifier; the last one may set "Exterior Film". For window i, the
' code takes the PriceModContainer from m_lUnitPriceMods and the WindowInfo_PB7 from lWinInfos and
' tests each rule's conditions in turn. When a rule matches, it adds to, multiplies or overwrites
' a modifier value and records the step through AddPricingHistory. Custom conditions are computed
' lazily through CustomCondition and cached in paired CF_ and CFNotSet_ fields on the window info,
' so each is computed at most once per window in this pass. Rules run in source order and each
' reads what the earlier ones left, so moving a block changes the totals.
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.PKLibrary.NonCS_Pricing
Imports WeltaRia.PKLibrary.CustomPKFunctions2


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1 and applies the rule blocks below to each window's entry
    ''' in m_lUnitPriceMods. lWinInfos and lGaInfos are indexed by the window index and lWsInfos by
    ''' the window-set index, so each array must be at least as long as its count or indexing
    ''' throws. The price book used for every lookup and custom call comes from the m_iPriceBookID
    ''' field, not from a parameter.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S142(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())


        ' Value written as the previous price in each history entry. For additions and
        ' multiplications it holds the operand being applied (the addend or the looked-up
        ' multiplier), not the modifier's value before the step. For overwrites it equals the new
        ' value.
        Dim lc_PreviousPrice As Single
        Dim wi_Win As WindowInfo_PB7
        Dim ga_grillApp As GrilleAppInfo_PB7
        ' Lookup keys passed to LookupPricingAttr. s_OverallSize is set to String.Empty at every
        ' lookup. s_NominalSize comes from the nominal-size answer in rule two and from the
        ' pricing-lookup answer in the later lookups.
        Dim s_NominalSize As String
        Dim s_OverallSize As String
        Dim s_AttrName As String
        ' Reused result of each rule test. Every rule begins by assigning it outright, so one
        ' rule's outcome never carries into the next rule's test.
        Dim zz_ShouldProcess As Boolean
        ' Working value of the modifier being changed; it is a Single, so sums and products carry
        ' single-precision error before Round is applied.
        Dim lc_ValueForItem As Single
        Dim wsi_winset As WindowSetInfo_PB7
        
        Dim i As Integer
        Dim j As Integer
        ' Container for the current window; every GetPriceModValue and SetPriceModValue in the
        ' loop body goes through it.
        Dim ppmcInfo As PriceModContainer
        
        ' Set once before the loop; the search inside the loop assigns it only when a matching set
        ' is found.
        wsi_winset = Nothing
        ' Each pass handles one window completely: nine rule blocks run in fixed order, each test
        ' immediately followed by its action, all against the same container.
        For i = 0 To iWindowCount - 1
            ppmcInfo = m_lUnitPriceMods.Item(i)    'assert that i_wincount will always equal items in WinPricemodlist
        
            ' Window and grille infos are paired with the container by the shared index i.
            wi_Win = lWinInfos(i)
            ga_grillApp = lGaInfos(i)
            ' Linear search for the first window set whose Windows collection contains this
            ' window's oWindow; Exit For keeps the first match when several sets contain it.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(wi_Win.oWindow) = True Then
                    wsi_winset = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Rule one, first alternative: series 32 with exterior colour answer "Beige" and
            ' interior finish "Interior Laminate". Each answer counts only when IsVisible reports
            ' its question as visible, and the answers must match the literals exactly.
            zz_ShouldProcess = wi_Win.iSeriesID = 32 AndAlso wi_Win.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(wi_Win.Q74_SpeciesFinishColor_ExteriorColor)    'Q74_SpeciesFinishColor_ExteriorColor = 0
            zz_ShouldProcess = zz_ShouldProcess AndAlso wi_Win.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(wi_Win.Q245_SpeciesFinishColor_InteriorFinish)    'Q245_SpeciesFinishColor_InteriorFinish = 0
            ' Memo pattern used for every custom condition. While CFNotSet_ is True,
            ' CustomCondition is called with this window's container and the price book, the
            ' result is stored in CF_, and the flag is cleared. Later tests on the same window
            ' read CF_ instead of calling again. Each step runs only if the earlier steps passed,
            ' so a failed colour test skips the custom calls entirely.
            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsDoubleHungBay Then
                    wi_Win.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsDoubleHungBay = False
                End If
                ' This alternative excludes double-hung bays, then pocket replacements, then
                ' oversized vinyl DH units; a True result on any one makes the test False.
                zz_ShouldProcess = Not wi_Win.CF_IsDoubleHungBay    'Q16_Unit_PricingLookup = 0    Category=MulledBY
            End If

            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_KVWPocketReplacement Then
                    wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_KVWPocketReplacement = False
                End If
                ' The pocket-replacement result stored here is reused by rule one's second
                ' alternative and by rules three to six without another call.
                zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
            End If

            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsOversizedVinylDH Then
                    wi_Win.CF_IsOversizedVinylDH = CustomCondition("IsOversizedVinylDH", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsOversizedVinylDH = False
                End If
                ' Last exclusion of the first alternative. If any exclusion hits, or a colour test
                ' failed, the = False block below is tried.
                zz_ShouldProcess = Not wi_Win.CF_IsOversizedVinylDH    'Q17_Unit_NominalSize = 0    Category=NominalSize
            End If

            ' The = False block acts as an OR: the second alternative runs only when the first
            ' failed at any step. It repeats the colour tests but requires a sliding door.
            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iSeriesID = 32 AndAlso wi_Win.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(wi_Win.Q74_SpeciesFinishColor_ExteriorColor)    'Q74_SpeciesFinishColor_ExteriorColor = 0
                zz_ShouldProcess = zz_ShouldProcess AndAlso wi_Win.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(wi_Win.Q245_SpeciesFinishColor_InteriorFinish)    'Q245_SpeciesFinishColor_InteriorFinish = 0
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsSlidingDoor Then
                        wi_Win.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsSlidingDoor = False
                    End If
                    zz_ShouldProcess = wi_Win.CF_IsSlidingDoor    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If

                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_KVWPocketReplacement Then
                        wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_KVWPocketReplacement = False
                    End If
                    ' Opposite of the first alternative: here pocket replacement must be True,
                    ' read from the cache if the first alternative already computed it.
                    zz_ShouldProcess = wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
                End If
            End If

            ' Adds the "Beige Vinyl" modifier into "Interior Laminate". Example: Beige Vinyl 40
            ' and Interior Laminate 100 give 140, logged with operator + and previous price 40.
            If zz_ShouldProcess Then
                lc_PreviousPrice = ppmcInfo.GetPriceModValue("Beige Vinyl")
                lc_ValueForItem = lc_PreviousPrice
                lc_ValueForItem = lc_ValueForItem + ppmcInfo.GetPriceModValue("Interior Laminate")
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                ' History receives the window index i, the operator symbol matching the arithmetic
                ' performed, and a rule number that differs for each step in this method.
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "+", 86478, CSng(lc_PreviousPrice), False)
            End If

            ' Rule two: same colour tests, then a sliding door, reusing the cached result when
            ' rule one already computed it, that is a custom-width unit.
            zz_ShouldProcess = wi_Win.iSeriesID = 32 AndAlso wi_Win.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(wi_Win.Q74_SpeciesFinishColor_ExteriorColor)    'Q74_SpeciesFinishColor_ExteriorColor = 0
            zz_ShouldProcess = zz_ShouldProcess AndAlso wi_Win.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(wi_Win.Q245_SpeciesFinishColor_InteriorFinish)    'Q245_SpeciesFinishColor_InteriorFinish = 0
            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsSlidingDoor Then
                    wi_Win.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsSlidingDoor = False
                End If
                zz_ShouldProcess = wi_Win.CF_IsSlidingDoor    'Q16_Unit_PricingLookup = 0    Category=MulledBY
            End If

            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsCustomWidthUnit Then
                    wi_Win.CF_IsCustomWidthUnit = CustomCondition("IsCustomWidthUnit", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsCustomWidthUnit = False
                End If
                ' The custom-width check runs only for sliding doors that passed the colour tests.
                zz_ShouldProcess = wi_Win.CF_IsCustomWidthUnit    'Q17_Unit_NominalSize = 0    Category=NominalSize
            End If

            ' Tried only when the width alternative failed. The colour and sliding-door tests are
            ' repeated, so a window that failed on colour is rejected again without any custom
            ' call.
            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iSeriesID = 32 AndAlso wi_Win.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(wi_Win.Q74_SpeciesFinishColor_ExteriorColor)    'Q74_SpeciesFinishColor_ExteriorColor = 0
                zz_ShouldProcess = zz_ShouldProcess AndAlso wi_Win.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(wi_Win.Q245_SpeciesFinishColor_InteriorFinish)    'Q245_SpeciesFinishColor_InteriorFinish = 0
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsSlidingDoor Then
                        wi_Win.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsSlidingDoor = False
                    End If
                    zz_ShouldProcess = wi_Win.CF_IsSlidingDoor    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If

                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsCustomHeightUnit Then
                        wi_Win.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsCustomHeightUnit = False
                    End If
                    ' The custom-height check is the only difference from the width alternative.
                    zz_ShouldProcess = wi_Win.CF_IsCustomHeightUnit    'Q614_Unit_Shape = 0    Category=Modifications
                End If
            End If

            ' Overwrites Interior Laminate with the base-price modifier, discarding anything rule
            ' one added for this window, then adds a looked-up attribute. VB string literals have
            ' no escape sequences, so the backslash in the key is literal and the container key
            ' must match it character for character.
            If zz_ShouldProcess Then
                lc_ValueForItem = ppmcInfo.GetPriceModValue("Temp Base Price w\o Special Charges")
                lc_PreviousPrice = lc_ValueForItem
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                ' Operator = with previous price equal to the new value marks an overwrite in the
                ' history.
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "=", 86479, CSng(lc_PreviousPrice), False)
                s_NominalSize = wi_Win.QV17_Unit_NominalSizeAnswer
                s_OverallSize = String.Empty
                s_AttrName = "Beige Vinyl Add - Latitude SP"
                ' Lookup is keyed by the nominal-size answer with "0" and an empty overall size.
                ' Example: base 500 and lookup 25 log 500 with = and then 525 with +.
                lc_ValueForItem = DataAccess.LookupPricingAttr(s_AttrName, "0", s_NominalSize, s_OverallSize, m_iPriceBookID)
                lc_PreviousPrice = lc_ValueForItem
                lc_ValueForItem = lc_ValueForItem + ppmcInfo.GetPriceModValue("Interior Laminate")
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "+", 86480, CSng(lc_PreviousPrice), False)
            End If

            ' Rule three: series 32 with glass answer "Insulated", the Interior Laminate finish,
            ' and the same three exclusions as rule one's first alternative; no OR alternative
            ' follows.
            zz_ShouldProcess = wi_Win.iSeriesID = 32 AndAlso wi_Win.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(wi_Win.Q23_Glass_Glass)    'Q23_Glass_Glass = 0
            zz_ShouldProcess = zz_ShouldProcess AndAlso wi_Win.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(wi_Win.Q245_SpeciesFinishColor_InteriorFinish)    'Q245_SpeciesFinishColor_InteriorFinish = 0
            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsDoubleHungBay Then
                    wi_Win.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsDoubleHungBay = False
                End If
                zz_ShouldProcess = Not wi_Win.CF_IsDoubleHungBay    'Q16_Unit_PricingLookup = 0    Category=MulledBY
            End If

            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_KVWPocketReplacement Then
                    wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_KVWPocketReplacement = False
                End If
                zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
            End If

            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsOversizedVinylDH Then
                    wi_Win.CF_IsOversizedVinylDH = CustomCondition("IsOversizedVinylDH", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsOversizedVinylDH = False
                End If
                zz_ShouldProcess = Not wi_Win.CF_IsOversizedVinylDH    'Q17_Unit_NominalSize = 0    Category=NominalSize
            End If

            ' Adds the "Insulated Glass Deduct" modifier as stored. If it held -20 and Interior
            ' Laminate held 100, the result would be 80, logged with previous price -20.
            If zz_ShouldProcess Then
                lc_PreviousPrice = ppmcInfo.GetPriceModValue("Insulated Glass Deduct")
                lc_ValueForItem = lc_PreviousPrice
                lc_ValueForItem = lc_ValueForItem + ppmcInfo.GetPriceModValue("Interior Laminate")
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "+", 86481, CSng(lc_PreviousPrice), False)
            End If

            ' Rule four: hinging answer "S" plus the Interior Laminate finish and the same three
            ' exclusions, again as a single alternative.
            zz_ShouldProcess = wi_Win.iSeriesID = 32 AndAlso wi_Win.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(wi_Win.Q20_Unit_Hinging)    'Q20_Unit_Hinging = 0
            zz_ShouldProcess = zz_ShouldProcess AndAlso wi_Win.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(wi_Win.Q245_SpeciesFinishColor_InteriorFinish)    'Q245_SpeciesFinishColor_InteriorFinish = 0
            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsDoubleHungBay Then
                    wi_Win.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsDoubleHungBay = False
                End If
                zz_ShouldProcess = Not wi_Win.CF_IsDoubleHungBay    'Q16_Unit_PricingLookup = 0    Category=MulledBY
            End If

            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_KVWPocketReplacement Then
                    wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_KVWPocketReplacement = False
                End If
                zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
            End If

            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsOversizedVinylDH Then
                    wi_Win.CF_IsOversizedVinylDH = CustomCondition("IsOversizedVinylDH", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsOversizedVinylDH = False
                End If
                zz_ShouldProcess = Not wi_Win.CF_IsOversizedVinylDH    'Q17_Unit_NominalSize = 0    Category=NominalSize
            End If

            ' Two successive additions, each logged separately. Example: Interior Laminate 100,
            ' Stationary Hardware 10 and Stationary Screen 5 give 110 and then 115.
            If zz_ShouldProcess Then
                lc_PreviousPrice = ppmcInfo.GetPriceModValue("Stationary Hardware")
                lc_ValueForItem = lc_PreviousPrice
                lc_ValueForItem = lc_ValueForItem + ppmcInfo.GetPriceModValue("Interior Laminate")
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "+", 86482, CSng(lc_PreviousPrice), False)
                lc_PreviousPrice = ppmcInfo.GetPriceModValue("Stationary Screen")
                lc_ValueForItem = lc_PreviousPrice
                lc_ValueForItem = lc_ValueForItem + ppmcInfo.GetPriceModValue("Interior Laminate")
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "+", 86483, CSng(lc_PreviousPrice), False)
            End If

            ' Rule five has three alternatives, all series 32 and none a pocket replacement: PType
            ' 11 not sized "Oversized", or PType 17 or 19 with shape 1. Unlike rules one to four,
            ' it does not test the interior finish question.
            zz_ShouldProcess = wi_Win.iPType = 11 AndAlso wi_Win.iSeriesID = 32 AndAlso wi_Win.QV17_Unit_NominalSizeAnswer <> "Oversized"    'Q17_Unit_NominalSize = 0    Category=NominalSize
            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_KVWPocketReplacement Then
                    wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_KVWPocketReplacement = False
                End If
                zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
            End If

            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iPType = 17 AndAlso wi_Win.iShape = 1 AndAlso wi_Win.iSeriesID = 32    'Q614_Unit_Shape = 0    Category=Modifications
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_KVWPocketReplacement Then
                        wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_KVWPocketReplacement = False
                    End If
                    zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
                End If
            End If

            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iPType = 19 AndAlso wi_Win.iShape = 1 AndAlso wi_Win.iSeriesID = 32    'Q614_Unit_Shape = 0    Category=Modifications
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_KVWPocketReplacement Then
                        wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_KVWPocketReplacement = False
                    End If
                    zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
                End If
            End If

            ' Scales Interior Laminate by a value looked up with the pricing-lookup answer, then
            ' passes the product to Round with arguments 1 and 2. Because it multiplies the
            ' accumulated value, the result depends on rules one to four having already run for
            ' this window. Example: multiplier 1.1 and Interior Laminate 115 give about 126.5
            ' before Round, and an Interior Laminate of 0 stays 0.
            If zz_ShouldProcess Then
                s_NominalSize = wi_Win.QV16_Unit_PricingLookupAnswer
                s_OverallSize = String.Empty
                s_AttrName = "Wood Laminate - DH-DSL-TSL"
                lc_ValueForItem = DataAccess.LookupPricingAttr(s_AttrName, "0", s_NominalSize, s_OverallSize, m_iPriceBookID)
                lc_PreviousPrice = lc_ValueForItem
                lc_ValueForItem = lc_ValueForItem * ppmcInfo.GetPriceModValue("Interior Laminate")
                lc_ValueForItem = Round(lc_ValueForItem, 1, 2)
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                ' The logged previous price is the multiplier, not Interior Laminate before
                ' scaling.
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "x", 86484, CSng(lc_PreviousPrice), False)
            End If

            ' Rule six has nine alternatives joined by the = False blocks below, all requiring
            ' series 32. The first four match on PType or BasePType and exclude pocket
            ' replacements. The fifth needs a double-hung transom. The sixth to eighth match PType
            ' 24, 64 or 26 with shape 1. The ninth needs a double-hung studio that is a loose
            ' sash.
            zz_ShouldProcess = wi_Win.iPType = 5 AndAlso wi_Win.iSeriesID = 32    'Q13_ProductLine = 0    Category=ProductLine
            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_KVWPocketReplacement Then
                    wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_KVWPocketReplacement = False
                End If
                zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
            End If

            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iPType = 3 AndAlso wi_Win.iSeriesID = 32    'Q13_ProductLine = 0    Category=ProductLine
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_KVWPocketReplacement Then
                        wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_KVWPocketReplacement = False
                    End If
                    zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
                End If
            End If

            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iBasePType = 4 AndAlso wi_Win.iSeriesID = 32    'Q63_BaseProductLine = 0    Category=ProductLine
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_KVWPocketReplacement Then
                        wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_KVWPocketReplacement = False
                    End If
                    zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
                End If
            End If

            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iPType = 1 AndAlso wi_Win.iBasePType = 11 AndAlso wi_Win.iSeriesID = 32    'Q13_ProductLine = 0    Category=ProductLine
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_KVWPocketReplacement Then
                        wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_KVWPocketReplacement = False
                    End If
                    zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
                End If
            End If

            ' Series 32 alone passes this field test, so CustomCondition for the transom is
            ' reached by any series-32 window that failed the first four alternatives.
            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iSeriesID = 32    'Q63_BaseProductLine = 0    Category=ProductLine
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsDoubleHungTransom Then
                        wi_Win.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsDoubleHungTransom = False
                    End If
                    ' A positive test here, unlike the Not tests used for exclusions; the
                    ' pocket-replacement exclusion still follows.
                    zz_ShouldProcess = wi_Win.CF_IsDoubleHungTransom    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If

                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_KVWPocketReplacement Then
                        wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_KVWPocketReplacement = False
                    End If
                    zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
                End If
            End If

            ' These three alternatives are plain field tests with no custom-condition call and no
            ' pocket-replacement exclusion.
            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iPType = 24 AndAlso wi_Win.iShape = 1 AndAlso wi_Win.iSeriesID = 32    'Q614_Unit_Shape = 0    Category=Modifications
            End If

            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iPType = 64 AndAlso wi_Win.iShape = 1 AndAlso wi_Win.iSeriesID = 32    'Q614_Unit_Shape = 0    Category=Modifications
            End If

            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iPType = 26 AndAlso wi_Win.iShape = 1 AndAlso wi_Win.iSeriesID = 32    'Q614_Unit_Shape = 0    Category=Modifications
            End If

            ' Last alternative: a studio unit that is also a loose sash and not a pocket
            ' replacement; each custom call happens only if the previous one returned True.
            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iSeriesID = 32    'Q63_BaseProductLine = 0    Category=ProductLine
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsDoubleHungStudio Then
                        wi_Win.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsDoubleHungStudio = False
                    End If
                    zz_ShouldProcess = wi_Win.CF_IsDoubleHungStudio    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If

                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsLooseSash Then
                        wi_Win.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsLooseSash = False
                    End If
                    zz_ShouldProcess = wi_Win.CF_IsLooseSash    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If

                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_KVWPocketReplacement Then
                        wi_Win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_KVWPocketReplacement = False
                    End If
                    zz_ShouldProcess = Not wi_Win.CF_KVWPocketReplacement    'Q614_Unit_Shape = 0    Category=Modifications
                End If
            End If

            ' Same scaling and rounding as rule five, but with a different lookup attribute. A
            ' window matching both rule five and rule six has Interior Laminate multiplied twice,
            ' once by each multiplier.
            If zz_ShouldProcess Then
                s_NominalSize = wi_Win.QV16_Unit_PricingLookupAnswer
                s_OverallSize = String.Empty
                s_AttrName = "Wood Laminate - AW-CS-PW-DHS-DHT-SP-SPT"
                lc_ValueForItem = DataAccess.LookupPricingAttr(s_AttrName, "0", s_NominalSize, s_OverallSize, m_iPriceBookID)
                lc_PreviousPrice = lc_ValueForItem
                lc_ValueForItem = lc_ValueForItem * ppmcInfo.GetPriceModValue("Interior Laminate")
                lc_ValueForItem = Round(lc_ValueForItem, 1, 2)
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "x", 86485, CSng(lc_PreviousPrice), False)
            End If

            ' Rule seven: a series-32 loose screen whose screen colour answer is one of three
            ' laminate colours, each tested in its own alternative. The loose-screen result is
            ' computed at most once and reused by the later alternatives.
            zz_ShouldProcess = wi_Win.iSeriesID = 32 AndAlso wi_Win.QV73_SpeciesFinishColor_ScreenColorAnswer = "Dark Oak Laminate" AndAlso IsVisible(wi_Win.Q73_SpeciesFinishColor_ScreenColor)    'Q73_SpeciesFinishColor_ScreenColor = 0
            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsLooseScreen Then
                    wi_Win.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsLooseScreen = False
                End If
                zz_ShouldProcess = wi_Win.CF_IsLooseScreen    'Q13_ProductLine = 0    Category=ProductLine
            End If

            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iSeriesID = 32 AndAlso wi_Win.QV73_SpeciesFinishColor_ScreenColorAnswer = "Natural Cherry Laminate" AndAlso IsVisible(wi_Win.Q73_SpeciesFinishColor_ScreenColor)    'Q73_SpeciesFinishColor_ScreenColor = 0
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsLooseScreen Then
                        wi_Win.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsLooseScreen = False
                    End If
                    zz_ShouldProcess = wi_Win.CF_IsLooseScreen    'Q13_ProductLine = 0    Category=ProductLine
                End If
            End If

            If zz_ShouldProcess = False Then
                zz_ShouldProcess = wi_Win.iSeriesID = 32 AndAlso wi_Win.QV73_SpeciesFinishColor_ScreenColorAnswer = "Natural Oak Laminate" AndAlso IsVisible(wi_Win.Q73_SpeciesFinishColor_ScreenColor)    'Q73_SpeciesFinishColor_ScreenColor = 0
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsLooseScreen Then
                        wi_Win.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsLooseScreen = False
                    End If
                    zz_ShouldProcess = wi_Win.CF_IsLooseScreen    'Q13_ProductLine = 0    Category=ProductLine
                End If
            End If

            ' Replaces Interior Laminate with the "Screen Only" value, discarding whatever rules
            ' one to six produced for this window. It then scales the value by the same attribute
            ' rule six uses. Example: Screen Only 30 and multiplier 1.2 log 30 with = and then 36
            ' with x before Round.
            If zz_ShouldProcess Then
                lc_ValueForItem = ppmcInfo.GetPriceModValue("Screen Only")
                lc_PreviousPrice = lc_ValueForItem
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "=", 86486, CSng(lc_PreviousPrice), False)
                s_NominalSize = wi_Win.QV16_Unit_PricingLookupAnswer
                s_OverallSize = String.Empty
                s_AttrName = "Wood Laminate - AW-CS-PW-DHS-DHT-SP-SPT"
                lc_ValueForItem = DataAccess.LookupPricingAttr(s_AttrName, "0", s_NominalSize, s_OverallSize, m_iPriceBookID)
                lc_PreviousPrice = lc_ValueForItem
                lc_ValueForItem = lc_ValueForItem * ppmcInfo.GetPriceModValue("Interior Laminate")
                lc_ValueForItem = Round(lc_ValueForItem, 1, 2)
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "x", 86487, CSng(lc_PreviousPrice), False)
            End If

            ' Rule eight: a series-32 component part kit with the Interior Laminate finish
            ' visible.
            zz_ShouldProcess = wi_Win.iSeriesID = 32 AndAlso wi_Win.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(wi_Win.Q245_SpeciesFinishColor_InteriorFinish)    'Q245_SpeciesFinishColor_InteriorFinish = 0
            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsComponentPartKit Then
                    wi_Win.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsComponentPartKit = False
                End If
                zz_ShouldProcess = wi_Win.CF_IsComponentPartKit    'Q16_Unit_PricingLookup = 0    Category=MulledBY
            End If

            ' Sets Interior Laminate to the value CustomValue returns for this container and price
            ' book, overriding every earlier rule's result for this window.
            If zz_ShouldProcess Then
                lc_ValueForItem = CustomValue("ReturnVinylInteriorLaminatePrice", New CustomPricingValueParam(ppmcInfo, m_iPriceBookID))
                lc_PreviousPrice = lc_ValueForItem
                ppmcInfo.SetPriceModValue("Interior Laminate", lc_ValueForItem)
                AddPricingHistory("Interior Laminate", CSng(lc_ValueForItem), i, -1, -1, -1, "=", 86488, CSng(lc_PreviousPrice), False)
            End If

            ' Rule nine has three alternatives keyed on the exterior feature, film frame colour
            ' and film sash colour answers. Each needs an answer other than "None" on a visible
            ' question and Is4500, and excludes component PDL kits. There is no series 32 test, so
            ' this rule can apply to a window of any series.
            zz_ShouldProcess = wi_Win.QV246_SpeciesFinishColor_ExteriorFeatureAnswer <> "None" AndAlso IsVisible(wi_Win.Q246_SpeciesFinishColor_ExteriorFeature)    'Q246_SpeciesFinishColor_ExteriorFeature = 0
            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_Is4500 Then
                    wi_Win.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_Is4500 = False
                End If
                ' Is4500 is cached once reached and reused by the film alternatives without
                ' another call.
                zz_ShouldProcess = wi_Win.CF_Is4500    'Q16_Unit_PricingLookup = 0    Category=MulledBY
            End If

            If zz_ShouldProcess Then
                If wi_Win.CFNotSet_IsComponentPartsPDLKit Then
                    wi_Win.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                    wi_Win.CFNotSet_IsComponentPartsPDLKit = False
                End If
                ' The PDL-kit exclusion appears in all three alternatives, so a window flagged as
                ' a PDL kit never matches this rule.
                zz_ShouldProcess = Not wi_Win.CF_IsComponentPartsPDLKit    'Q16_Unit_PricingLookup = 0    Category=MulledBY
            End If

            If zz_ShouldProcess = False Then
                ' Reached whenever the feature alternative failed at any step; a window already
                ' rejected as a PDL kit is rejected again from the cached flag.
                zz_ShouldProcess = wi_Win.QV238_SpeciesFinishColor_ExteriorFilmFrameColorAnswer <> "None" AndAlso IsVisible(wi_Win.Q238_SpeciesFinishColor_ExteriorFilmFrameColor)    'Q238_SpeciesFinishColor_ExteriorFilmFrameColor = 0
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_Is4500 Then
                        wi_Win.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_Is4500 = False
                    End If
                    zz_ShouldProcess = wi_Win.CF_Is4500    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If

                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsComponentPartsPDLKit Then
                        wi_Win.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsComponentPartsPDLKit = False
                    End If
                    zz_ShouldProcess = Not wi_Win.CF_IsComponentPartsPDLKit    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If

                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsFSCSlidingDoor Then
                        wi_Win.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsFSCSlidingDoor = False
                    End If
                    ' The FSC sliding-door exclusion appears only in the two film alternatives,
                    ' not in the exterior-feature one.
                    zz_ShouldProcess = Not wi_Win.CF_IsFSCSlidingDoor    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If
            End If

            If zz_ShouldProcess = False Then
                ' Same chain as the frame alternative, but keyed on the sash colour question.
                zz_ShouldProcess = wi_Win.QV239_SpeciesFinishColor_ExteriorFilmSashColorAnswer <> "None" AndAlso IsVisible(wi_Win.Q239_SpeciesFinishColor_ExteriorFilmSashColor)    'Q239_SpeciesFinishColor_ExteriorFilmSashColor = 0
                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_Is4500 Then
                        wi_Win.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_Is4500 = False
                    End If
                    zz_ShouldProcess = wi_Win.CF_Is4500    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If

                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsComponentPartsPDLKit Then
                        wi_Win.CF_IsComponentPartsPDLKit = CustomCondition("IsComponentPartsPDLKit", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsComponentPartsPDLKit = False
                    End If
                    zz_ShouldProcess = Not wi_Win.CF_IsComponentPartsPDLKit    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If

                If zz_ShouldProcess Then
                    If wi_Win.CFNotSet_IsFSCSlidingDoor Then
                        wi_Win.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(ppmcInfo, m_iPriceBookID))
                        wi_Win.CFNotSet_IsFSCSlidingDoor = False
                    End If
                    zz_ShouldProcess = Not wi_Win.CF_IsFSCSlidingDoor    'Q16_Unit_PricingLookup = 0    Category=MulledBY
                End If
            End If

            ' Writes the "Exterior Film" modifier by plain assignment from CustomValue. This step
            ' itself reads no modifier from the container, so the Interior Laminate total built
            ' above does not feed into it here.
            If zz_ShouldProcess Then
                lc_ValueForItem = CustomValue("ReturnExteriorFeaturePrice", New CustomPricingValueParam(ppmcInfo, m_iPriceBookID))
                lc_PreviousPrice = lc_ValueForItem
                ppmcInfo.SetPriceModValue("Exterior Film", lc_ValueForItem)
                AddPricingHistory("Exterior Film", CSng(lc_ValueForItem), i, -1, -1, -1, "=", 86472, CSng(lc_PreviousPrice), False)
            End If
        Next i
    End Sub

End Class
