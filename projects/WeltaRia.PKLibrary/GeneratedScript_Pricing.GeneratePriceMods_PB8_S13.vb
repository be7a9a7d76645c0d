' Sets the "Base Price" price modifier for each unit by walking the windows in index order and
' testing a fixed sequence of eight rules against that window's answers and product data. Each
' rule is an OR of one or more alternatives. A rule passes only if the answer matches, the
' question is visible, and the right cached custom conditions hold. A passing rule looks up a
' two-dimensional price table, writes the result into the unit's PriceModContainer under "Base
' Price", and records a pricing-history entry. The custom conditions are computed at most once per
' window and cached on the WindowInfo_PB8, so later rules and later calls reuse them.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

''' <summary>
''' Relies on two things: m_lUnitPriceMods and lWinInfos are indexed by the same window index, and
''' both hold at least iWindowCount entries. The rules are not exclusive. Every passing rule calls
''' SetPriceModValue with the same "Base Price" key, so when several rules pass, the call from the
''' rule furthest down the method is the last one made. With iWindowCount of zero the loop body
''' never runs and nothing is priced.
''' </summary>
<JitInPKCaching()>
Private Sub GeneratePriceMods_PB8_S13(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8(), ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())
' sngPrice holds the table value from the most recent passing rule. sngResult is set equal to it
' before each AddPricingHistory call, so both history arguments always carry the same number.
Dim sngResult As Single
Dim sngPrice As Single
Dim oGaInfo As GrilleAppInfo_PB8
Dim bMatch As Boolean
Dim oPriceMods As PriceModContainer
Dim oWinInfo As WindowInfo_PB8
' Declared outside the window loop and set only when a window set contains the current window. If
' no set contains a later window, the variable keeps the set found for an earlier one.
Dim oWsInfo As WindowSetInfo_PB8 = Nothing
Dim iFirstWin As Integer = 0
Dim iWin As Integer
Dim iWs As Integer
' iFirstWin is always 0 here, so every window from 0 through iWindowCount - 1 is visited once, in
' order.
For iWin = iFirstWin To iWindowCount - 1
    ' The container fetched here is the single target for all writes for this window. It is also
    ' handed to every CustomCondition call through CustomCodePricingConditionParam, together with
    ' m_iPriceBookID.
    oPriceMods = m_lUnitPriceMods.Item(iWin)
    oWinInfo = lWinInfos(iWin)
    oGaInfo = lGaInfos(iWin)
    ' Linear search over the window sets. Exit For keeps the first set whose Windows collection
    ' contains this window, so a window listed in two sets is tied to the lower-indexed one.
    For iWs = 0 To iWindowsetCount - 1
        If lWsInfos(iWs).windowSet.Windows.Contains(oWinInfo.oWindow) Then
            oWsInfo = lWsInfos(iWs)
            Exit For
        End If
    Next
    ' Rule 1, first alternative: series 32, product type Window on a Door base type, hinging
    ' answer "ASR", and the hinging question visible. Because AndAlso short-circuits, IsVisible is
    ' only called once the string comparisons already hold.
    bMatch = (oWinInfo.iPType = ProductTypes.Window AndAlso oWinInfo.iBasePType = ProductTypes.Door AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV20_Unit_HingingAnswer = "ASR" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
    If bMatch Then
        ' Lazy cache pattern used throughout the method. While CFNotSet_IsLooseGlass is True the
        ' condition has never been computed, so CustomCondition is called once. Its result goes to
        ' CF_IsLooseGlass and the flag is cleared. Every later check for this window, in any rule,
        ' reads the cached value without calling CustomCondition again.
        If oWinInfo.CFNotSet_IsLooseGlass Then
            oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
            oWinInfo.CFNotSet_IsLooseGlass = False
        End If
        ' The alternative passes only when the unit is not loose glass. For example, a cached
        ' CF_IsLooseGlass of True turns an otherwise matching "ASR" window into a non-match, and
        ' control falls through to the "SAL" alternative below.
        bMatch = Not oWinInfo.CF_IsLooseGlass
    End If
    ' Each "If Not bMatch" block is the next OR alternative of the same rule. It is tried only
    ' when every earlier alternative failed, so at most one loose-glass result feeds the rule's
    ' final bMatch.
    If Not bMatch Then
        ' Rule 1, second alternative: identical to the first except the hinging answer must be
        ' "SAL". Example: a series 32 Window-on-Door unit with visible hinging "SAL" and no loose
        ' glass fails "ASR" here. It passes this alternative, computing IsLooseGlass at most once,
        ' and is priced from "LatitudeSWBasePrices2".
        bMatch = (oWinInfo.iPType = ProductTypes.Window AndAlso oWinInfo.iBasePType = ProductTypes.Door AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV20_Unit_HingingAnswer = "SAL" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
        If bMatch Then
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            bMatch = Not oWinInfo.CF_IsLooseGlass
        End If
    End If
    If Not bMatch Then
        ' Rule 1, third alternative, for hinging answer "SS". The remaining conditions are the
        ' same as the first two alternatives.
        bMatch = (oWinInfo.iPType = ProductTypes.Window AndAlso oWinInfo.iBasePType = ProductTypes.Door AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV20_Unit_HingingAnswer = "SS" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
        If bMatch Then
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            bMatch = Not oWinInfo.CF_IsLooseGlass
        End If
    End If
    ' Rule 1 action. It only runs if one of the three hinging alternatives above left bMatch True.
    If bMatch Then
        ' Two-dimensional lookup for the containing unit in the named table, with Rnd_footage as
        ' the RoundFirst mode and 0 as the last argument. The returned Single is used unchanged as
        ' the base price.
        sngPrice = DimensionalLookup(oPriceMods.ContainingUnit, Nothing, DimensionSets.TwoDimensional, False, Data.RoundFirst.Rnd_footage, "LatitudeSWBasePrices2", 0)
        sngResult = sngPrice
        oPriceMods.SetPriceModValue("Base Price", sngPrice)
        ' The history entry carries the modifier name, the value, the window index, the "="
        ' operator, an id number and the result. The id numbers run from 87928 through 87935, one
        ' per rule, so each entry can be told apart by the rule that produced it.
        AddPricingHistory("Base Price", sngPrice, iWin, -1.0!, SubUnitTypes.Undefined, -1.0!, "=", 87928, sngResult, False)
    End If
    ' Rule 2 starts from a fresh bMatch, so the outcome of rule 1 does not carry into it. It uses
    ' the same series 32 Window-on-Door test as rule 1, but with hinging answer "AL" or "AR".
    bMatch = (oWinInfo.iPType = ProductTypes.Window AndAlso oWinInfo.iBasePType = ProductTypes.Door AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV20_Unit_HingingAnswer = "AL" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
    If bMatch Then
        If oWinInfo.CFNotSet_IsLooseGlass Then
            oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
            oWinInfo.CFNotSet_IsLooseGlass = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseGlass
    End If
    If Not bMatch Then
        bMatch = (oWinInfo.iPType = ProductTypes.Window AndAlso oWinInfo.iBasePType = ProductTypes.Door AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV20_Unit_HingingAnswer = "AR" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
        If bMatch Then
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            bMatch = Not oWinInfo.CF_IsLooseGlass
        End If
    End If
    If bMatch Then
        ' Same lookup as rule 1 but against the "- French" table. A unit passing both rule 1 and
        ' rule 2 cannot occur, because each needs a different single hinging answer.
        sngPrice = DimensionalLookup(oPriceMods.ContainingUnit, Nothing, DimensionSets.TwoDimensional, False, Data.RoundFirst.Rnd_footage, "LatitudeSWBasePrices2 - French", 0)
        sngResult = sngPrice
        oPriceMods.SetPriceModValue("Base Price", sngPrice)
        AddPricingHistory("Base Price", sngPrice, iWin, -1.0!, SubUnitTypes.Undefined, -1.0!, "=", 87929, sngResult, False)
    End If
    ' Rule 3 covers series 32 units whose own product type is Door rather than Window, so it never
    ' passes together with rules 1 or 2. Unlike those rules it checks no question answers or
    ' visibility, only the loose-glass condition.
    bMatch = (oWinInfo.iPType = ProductTypes.Door AndAlso oWinInfo.iBasePType = ProductTypes.Door AndAlso oWinInfo.iSeriesID = 32)
    If bMatch Then
        If oWinInfo.CFNotSet_IsLooseGlass Then
            oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
            oWinInfo.CFNotSet_IsLooseGlass = False
        End If
        bMatch = Not oWinInfo.CF_IsLooseGlass
    End If
    ' Rule 3 action: prices from "LatitudeSWBasePrices1" and logs id 87930.
    If bMatch Then
        sngPrice = DimensionalLookup(oPriceMods.ContainingUnit, Nothing, DimensionSets.TwoDimensional, False, Data.RoundFirst.Rnd_footage, "LatitudeSWBasePrices1", 0)
        sngResult = sngPrice
        oPriceMods.SetPriceModValue("Base Price", sngPrice)
        AddPricingHistory("Base Price", sngPrice, iWin, -1.0!, SubUnitTypes.Undefined, -1.0!, "=", 87930, sngResult, False)
    End If
    ' Rule 4 is built by folding three answer tests into bMatch with AndAlso: frame type "Sash
    ' Set", operation "Inswing" and hinging "SDLT". Each question must also be visible. Once one
    ' test fails, the later lines leave bMatch False. No series or product type is checked here.
    bMatch = (oWinInfo.QV3_Unit_FrameTypeAnswer = "Sash Set" AndAlso IsVisible(oWinInfo.Q3_Unit_FrameType))
    bMatch = (bMatch AndAlso oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
    bMatch = (bMatch AndAlso oWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
    If bMatch Then
        ' IsExteriorDoor is cached the same way as IsLooseGlass. It is checked first, so for a
        ' non-exterior door IsLooseGlass is not computed by this rule at all.
        If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
        End If
        bMatch = oWinInfo.CF_IsExteriorDoor
        If bMatch Then
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            bMatch = Not oWinInfo.CF_IsLooseGlass
        End If
    End If
    ' Rule 4 action: "LatitudeSWBasePricesSSSdlt" table, id 87931.
    If bMatch Then
        sngPrice = DimensionalLookup(oPriceMods.ContainingUnit, Nothing, DimensionSets.TwoDimensional, False, Data.RoundFirst.Rnd_footage, "LatitudeSWBasePricesSSSdlt", 0)
        sngResult = sngPrice
        oPriceMods.SetPriceModValue("Base Price", sngPrice)
        AddPricingHistory("Base Price", sngPrice, iWin, -1.0!, SubUnitTypes.Undefined, -1.0!, "=", 87931, sngResult, False)
    End If
    ' Rule 5 mirrors rule 4 but requires frame type "Direct Set". The two rules need different
    ' frame-type answers, so at most one of them passes.
    bMatch = (oWinInfo.QV3_Unit_FrameTypeAnswer = "Direct Set" AndAlso IsVisible(oWinInfo.Q3_Unit_FrameType))
    bMatch = (bMatch AndAlso oWinInfo.QV24_Unit_OperationAnswer = "Inswing" AndAlso IsVisible(oWinInfo.Q24_Unit_Operation))
    bMatch = (bMatch AndAlso oWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging))
    If bMatch Then
        If oWinInfo.CFNotSet_IsExteriorDoor Then
            oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
            oWinInfo.CFNotSet_IsExteriorDoor = False
        End If
        bMatch = oWinInfo.CF_IsExteriorDoor
        If bMatch Then
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            bMatch = Not oWinInfo.CF_IsLooseGlass
        End If
    End If
    ' Rule 5 action: "LatitudeSWBasePricesDSSdlt" table, id 87932.
    If bMatch Then
        sngPrice = DimensionalLookup(oPriceMods.ContainingUnit, Nothing, DimensionSets.TwoDimensional, False, Data.RoundFirst.Rnd_footage, "LatitudeSWBasePricesDSSdlt", 0)
        sngResult = sngPrice
        oPriceMods.SetPriceModValue("Base Price", sngPrice)
        AddPricingHistory("Base Price", sngPrice, iWin, -1.0!, SubUnitTypes.Undefined, -1.0!, "=", 87932, sngResult, False)
    End If
    ' Rule 6 covers series 37 with one of four visible performance answers, tried in order as OR
    ' alternatives. This first one is "Impact Missile D - Zone 4".
    bMatch = (oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
    If bMatch Then
        ' Cached condition chain, in order: IsAwning, then not IsLooseFrame, then not
        ' IsLooseGlass, then not IsOversized, then UseStandardVinylBasePrice. Each later condition
        ' is computed only if all earlier ones passed, so a unit that is not an awning never
        ' triggers the other four CustomCondition calls in this rule.
        If oWinInfo.CFNotSet_IsAwning Then
            oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
            oWinInfo.CFNotSet_IsAwning = False
        End If
        bMatch = oWinInfo.CF_IsAwning
        If bMatch Then
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            bMatch = Not oWinInfo.CF_IsLooseFrame
            If bMatch Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bMatch = Not oWinInfo.CF_IsLooseGlass
                If bMatch Then
                    ' IsOversized must be False for the rule to pass. A True result stops the
                    ' chain before UseStandardVinylBasePrice is looked at.
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bMatch = Not oWinInfo.CF_IsOversized
                    If bMatch Then
                        ' Unlike the negated conditions above, UseStandardVinylBasePrice must be
                        ' True. It becomes the final value of bMatch for this alternative.
                        If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                            oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                        End If
                        bMatch = oWinInfo.CF_UseStandardVinylBasePrice
                    End If
                End If
            End If
        End If
    End If
    ' Second alternative of rule 6, for "Impact Missile D - Zone 4 - Not Rated". The condition
    ' chain is the same as the first alternative. Any conditions the first alternative already
    ' computed are now read from the cache.
    If Not bMatch Then
        bMatch = (oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
        If bMatch Then
            If oWinInfo.CFNotSet_IsAwning Then
                oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsAwning = False
            End If
            bMatch = oWinInfo.CF_IsAwning
            If bMatch Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bMatch = Not oWinInfo.CF_IsLooseFrame
                If bMatch Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatch = Not oWinInfo.CF_IsLooseGlass
                    If bMatch Then
                        If oWinInfo.CFNotSet_IsOversized Then
                            oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsOversized = False
                        End If
                        bMatch = Not oWinInfo.CF_IsOversized
                        If bMatch Then
                            If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                                oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                                oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                            End If
                            bMatch = oWinInfo.CF_UseStandardVinylBasePrice
                        End If
                    End If
                End If
            End If
        End If
    End If
    ' Third alternative of rule 6, for "High Velocity Hurricane Zone", with the same condition
    ' chain.
    If Not bMatch Then
        bMatch = (oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
        If bMatch Then
            If oWinInfo.CFNotSet_IsAwning Then
                oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsAwning = False
            End If
            bMatch = oWinInfo.CF_IsAwning
            If bMatch Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bMatch = Not oWinInfo.CF_IsLooseFrame
                If bMatch Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatch = Not oWinInfo.CF_IsLooseGlass
                    If bMatch Then
                        If oWinInfo.CFNotSet_IsOversized Then
                            oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsOversized = False
                        End If
                        bMatch = Not oWinInfo.CF_IsOversized
                        If bMatch Then
                            If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                                oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                                oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                            End If
                            bMatch = oWinInfo.CF_UseStandardVinylBasePrice
                        End If
                    End If
                End If
            End If
        End If
    End If
    ' Fourth alternative of rule 6, for "High Velocity Hurricane Zone - Not Rated", with the same
    ' condition chain.
    If Not bMatch Then
        bMatch = (oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
        If bMatch Then
            If oWinInfo.CFNotSet_IsAwning Then
                oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsAwning = False
            End If
            bMatch = oWinInfo.CF_IsAwning
            If bMatch Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bMatch = Not oWinInfo.CF_IsLooseFrame
                If bMatch Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatch = Not oWinInfo.CF_IsLooseGlass
                    If bMatch Then
                        If oWinInfo.CFNotSet_IsOversized Then
                            oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsOversized = False
                        End If
                        bMatch = Not oWinInfo.CF_IsOversized
                        If bMatch Then
                            If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                                oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                                oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                            End If
                            bMatch = oWinInfo.CF_UseStandardVinylBasePrice
                        End If
                    End If
                End If
            End If
        End If
    End If
    ' Rule 6 action: "WindquestAWBasePrices IPD" table with footage rounding, id 87933.
    If bMatch Then
        sngPrice = DimensionalLookup(oPriceMods.ContainingUnit, Nothing, DimensionSets.TwoDimensional, False, Data.RoundFirst.Rnd_footage, "WindquestAWBasePrices IPD", 0)
        sngResult = sngPrice
        oPriceMods.SetPriceModValue("Base Price", sngPrice)
        AddPricingHistory("Base Price", sngPrice, iWin, -1.0!, SubUnitTypes.Undefined, -1.0!, "=", 87933, sngResult, False)
    End If
    ' Rule 7 is the complement of rule 6's answer list. It passes for series 37 when the
    ' performance question is visible and its answer is none of the four strings. An answer of any
    ' other text, including an empty one, passes this part. A hidden question fails it.
    bMatch = (oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
    bMatch = (bMatch AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
    bMatch = (bMatch AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
    bMatch = (bMatch AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
    ' The first alternative of rule 7 checks IsAwning, not IsLooseGlass, not IsOversized and
    ' UseStandardVinylBasePrice. It does not test IsLooseFrame.
    If bMatch Then
        If oWinInfo.CFNotSet_IsAwning Then
            oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
            oWinInfo.CFNotSet_IsAwning = False
        End If
        bMatch = oWinInfo.CF_IsAwning
        If bMatch Then
            If oWinInfo.CFNotSet_IsLooseGlass Then
                oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseGlass = False
            End If
            bMatch = Not oWinInfo.CF_IsLooseGlass
            If bMatch Then
                If oWinInfo.CFNotSet_IsOversized Then
                    oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversized = False
                End If
                bMatch = Not oWinInfo.CF_IsOversized
                If bMatch Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bMatch = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
        End If
    End If
    ' Second alternative of rule 7. It tests the same four exclusions in a different order and
    ' adds the not-IsLooseFrame step to the condition chain. It is reached only when the first
    ' alternative left bMatch False.
    If Not bMatch Then
        bMatch = (oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
        bMatch = (bMatch AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
        bMatch = (bMatch AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
        bMatch = (bMatch AndAlso oWinInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
        If bMatch Then
            If oWinInfo.CFNotSet_IsAwning Then
                oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsAwning = False
            End If
            bMatch = oWinInfo.CF_IsAwning
            If bMatch Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bMatch = Not oWinInfo.CF_IsLooseFrame
                If bMatch Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatch = Not oWinInfo.CF_IsLooseGlass
                    If bMatch Then
                        If oWinInfo.CFNotSet_IsOversized Then
                            oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsOversized = False
                        End If
                        bMatch = Not oWinInfo.CF_IsOversized
                        If bMatch Then
                            If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                                oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                                oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                            End If
                            bMatch = oWinInfo.CF_UseStandardVinylBasePrice
                        End If
                    End If
                End If
            End If
        End If
    End If
    ' Rule 6 needs one of the four answers and rule 7 needs none of them, so both cannot pass for
    ' the same unit.
    If bMatch Then
        ' This is the only lookup in the method that uses Rnd_width instead of Rnd_footage as the
        ' RoundFirst mode. It reads the "WindquestAWBasePrices NI-EP" table and logs id 87934.
        sngPrice = DimensionalLookup(oPriceMods.ContainingUnit, Nothing, DimensionSets.TwoDimensional, False, Data.RoundFirst.Rnd_width, "WindquestAWBasePrices NI-EP", 0)
        sngResult = sngPrice
        oPriceMods.SetPriceModValue("Base Price", sngPrice)
        AddPricingHistory("Base Price", sngPrice, iWin, -1.0!, SubUnitTypes.Undefined, -1.0!, "=", 87934, sngResult, False)
    End If
    ' Rule 8 uses the same four performance answers and condition chain as rule 6, except that
    ' IsCasement replaces IsAwning as the first condition. A cached IsAwning result therefore does
    ' not decide this rule.
    bMatch = (oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
    If bMatch Then
        If oWinInfo.CFNotSet_IsCasement Then
            oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
            oWinInfo.CFNotSet_IsCasement = False
        End If
        bMatch = oWinInfo.CF_IsCasement
        If bMatch Then
            If oWinInfo.CFNotSet_IsLooseFrame Then
                oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsLooseFrame = False
            End If
            bMatch = Not oWinInfo.CF_IsLooseFrame
            If bMatch Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bMatch = Not oWinInfo.CF_IsLooseGlass
                If bMatch Then
                    If oWinInfo.CFNotSet_IsOversized Then
                        oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversized = False
                    End If
                    bMatch = Not oWinInfo.CF_IsOversized
                    If bMatch Then
                        If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                            oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                        End If
                        bMatch = oWinInfo.CF_UseStandardVinylBasePrice
                    End If
                End If
            End If
        End If
    End If
    ' Second alternative of rule 8, for "Impact Missile D - Zone 4 - Not Rated". The casement
    ' chain is the same, with cached results reused.
    If Not bMatch Then
        bMatch = (oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
        If bMatch Then
            If oWinInfo.CFNotSet_IsCasement Then
                oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCasement = False
            End If
            bMatch = oWinInfo.CF_IsCasement
            If bMatch Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bMatch = Not oWinInfo.CF_IsLooseFrame
                If bMatch Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatch = Not oWinInfo.CF_IsLooseGlass
                    If bMatch Then
                        If oWinInfo.CFNotSet_IsOversized Then
                            oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsOversized = False
                        End If
                        bMatch = Not oWinInfo.CF_IsOversized
                        If bMatch Then
                            If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                                oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                                oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                            End If
                            bMatch = oWinInfo.CF_UseStandardVinylBasePrice
                        End If
                    End If
                End If
            End If
        End If
    End If
    ' Third alternative of rule 8, for "High Velocity Hurricane Zone".
    If Not bMatch Then
        bMatch = (oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
        If bMatch Then
            If oWinInfo.CFNotSet_IsCasement Then
                oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCasement = False
            End If
            bMatch = oWinInfo.CF_IsCasement
            If bMatch Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bMatch = Not oWinInfo.CF_IsLooseFrame
                If bMatch Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatch = Not oWinInfo.CF_IsLooseGlass
                    If bMatch Then
                        If oWinInfo.CFNotSet_IsOversized Then
                            oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsOversized = False
                        End If
                        bMatch = Not oWinInfo.CF_IsOversized
                        If bMatch Then
                            If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                                oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                                oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                            End If
                            bMatch = oWinInfo.CF_UseStandardVinylBasePrice
                        End If
                    End If
                End If
            End If
        End If
    End If
    ' Fourth alternative of rule 8, for "High Velocity Hurricane Zone - Not Rated". The casement
    ' chain is the same.
    If Not bMatch Then
        bMatch = (oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))
        If bMatch Then
            If oWinInfo.CFNotSet_IsCasement Then
                oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                oWinInfo.CFNotSet_IsCasement = False
            End If
            bMatch = oWinInfo.CF_IsCasement
            If bMatch Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bMatch = Not oWinInfo.CF_IsLooseFrame
                If bMatch Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bMatch = Not oWinInfo.CF_IsLooseGlass
                    If bMatch Then
                        If oWinInfo.CFNotSet_IsOversized Then
                            oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsOversized = False
                        End If
                        bMatch = Not oWinInfo.CF_IsOversized
                        If bMatch Then
                            If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                                oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                                oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                            End If
                            bMatch = oWinInfo.CF_UseStandardVinylBasePrice
                        End If
                    End If
                End If
            End If
        End If
    End If
    ' Rule 8 is the last rule, so its "Base Price" call is the last one made for any unit that
    ' also passed an earlier rule.
    If bMatch Then
        ' Rule 8 action: "WindquestCSBasePrices IPD" table with footage rounding, id 87935. After
        ' this the loop moves to the next window index.
        sngPrice = DimensionalLookup(oPriceMods.ContainingUnit, Nothing, DimensionSets.TwoDimensional, False, Data.RoundFirst.Rnd_footage, "WindquestCSBasePrices IPD", 0)
        sngResult = sngPrice
        oPriceMods.SetPriceModValue("Base Price", sngPrice)
        AddPricingHistory("Base Price", sngPrice, iWin, -1.0!, SubUnitTypes.Undefined, -1.0!, "=", 87935, sngResult, False)
    End If
Next
End Sub

End Class
