' Applies seven window-level pricing rules to each window in turn, changing the "Base Price" and
' "Insulated Glass Deduct" entries in that window's price-mod container. For window i, the code
' pairs lWinInfos(i) with the i-th PriceModContainer in m_lUnitPriceMods. It then tests each rule
' as a chain of series, size, shape and glass-answer checks plus named CustomCondition checks,
' trying alternative chains one after another until one passes. Each CustomCondition result is
' cached on the WindowInfo_PB8 through a CF_ value and CFNotSet_ flag pair, so within one call
' each named condition runs at most once per window and later rules reuse it. When a rule passes,
' DimensionalLookup supplies an amount that is either added to Base Price or written over
' Insulated Glass Deduct, and AddPricingHistory records the step.
Imports WeltaRia
Imports WeltaRia.Data


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Window Price Mods"
    ''' <summary>
    ''' Several preconditions apply. m_lUnitPriceMods must be a List(Of PriceModContainer) holding
    ''' at least iWindowCount containers in the same order as lWinInfos. lWinInfos and lGaInfos need
    ''' at least iWindowCount entries, and lWsInfos needs at least iWindowsetCount; otherwise the
    ''' cast or an index throws. With iWindowCount of zero or less the loop body never runs and
    ''' nothing is priced. The seven rule blocks run in a fixed order for every window. That order
    ''' matters because later "=" rules overwrite earlier ones and each "+" rule adds to the total
    ''' left by the ones before it.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S123(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer _
                                                         , ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8 _
                                                         , ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8 _
                                                         , ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8 _
                                                         , ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' This holds the value that is actually stored. For "+" rules it is the lookup amount plus
        ' the current Base Price; for "=" rules it is the lookup amount itself. Both are Single,
        ' so sums carry single-precision rounding.
        Dim tempPriceMod_F6 As Single
        ' This holds the raw amount returned by DimensionalLookup, kept apart from the stored
        ' total so AddPricingHistory can log both the new value and the amount that produced it.
        Dim tempPriceModA_F6 As Single
        Dim oGaInfo As GrilleAppInfo_PB8

        ' This carries the result of the current test chain. Once a step sets it False, every
        ' following "If bApplyRule" step is skipped, so the CustomCondition calls in those steps
        ' never happen for that chain. Each rule block begins by reassigning it, so no result
        ' leaks from one rule into the next.
        Dim bApplyRule As Boolean

        ' The price-mod container of the window being priced. Every CustomCondition parameter and
        ' every Get/SetPriceModValue call goes through it.
        Dim oContainer As PriceModContainer
        Dim oWInfo As WindowInfo_PB8
        ' This is declared outside the window loop and starts as Nothing. If no window set
        ' contains the current window, it keeps the set found for the previous window, or Nothing
        ' on the first pass.
        Dim oWSInfo As WindowSetInfo_PB8 = Nothing

        ' One pass per window. The index i ties together the container, the window info, the
        ' grille info and the window index passed to AddPricingHistory.
        For i As Integer = 0 To iWindowCount - 1
            ' The field is cast on every pass. The cast throws if m_lUnitPriceMods is not a
            ' List(Of PriceModContainer), and the index throws if the list is shorter than
            ' iWindowCount.
            oContainer = CType(m_lUnitPriceMods, List(Of PriceModContainer))(i)
            oWInfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)

            ' This is a linear search for the window set whose Windows collection contains this
            ' window. Exit For means that if a window sat in several sets, the first one in
            ' lWsInfos order would win.
            For k As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(k).windowSet.Windows.Contains(oWInfo.oWindow) Then
                    oWSInfo = lWsInfos(k)
                    Exit For
                End If
            Next

            ' Rule 1, first alternative: series 37 and a size answer other than "Oversized". The
            ' chain then requires IsCasementAwningPicture true, IsImpact false, IsLooseFrame true
            ' and KVWPocketReplacement false.
            bApplyRule = (oWInfo.iSeriesID = 37 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bApplyRule Then
                ' This is the lazy-cache pattern used for every condition in this method. The
                ' first time a window reaches this step, CustomCondition is called with a
                ' parameter built from the container and m_iPriceBookID, the result goes into CF_,
                ' and the CFNotSet_ flag is cleared. Clearing the flag after storing the result is
                ' what stops a second call; without it the condition would be re-evaluated at
                ' every later use.
                If oWInfo.CFNotSet_IsCasementAwningPicture Then
                    oWInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                ' A window that is not a casement/awning picture ends the chain here, so IsImpact
                ' and IsLooseFrame are not evaluated for it by this alternative.
                bApplyRule = oWInfo.CF_IsCasementAwningPicture
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_IsImpact Then
                    oWInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsImpact = False
                End If
                ' IsImpact must be False for the chain to continue, so the cached value is
                ' negated.
                bApplyRule = Not oWInfo.CF_IsImpact
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_IsLooseFrame Then
                    oWInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsLooseFrame = False
                End If
                ' A loose frame is required in this alternative. The fallback below drops this
                ' test and requires "No Glass" instead.
                bApplyRule = oWInfo.CF_IsLooseFrame
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_KVWPocketReplacement Then
                    oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyRule = Not oWInfo.CF_KVWPocketReplacement
            End If
            ' Rule 1, second alternative, tried only when the first failed. It rebuilds the test
            ' from scratch: series 37, not "Oversized", glass answer "No Glass" with the glass
            ' question visible, casement/awning picture, not impact, not KVWPocketReplacement. For
            ' example, a series 37 picture window with no glass and no loose frame fails the first
            ' alternative at IsLooseFrame and can still pass here. Conditions already cached by
            ' the first alternative are read back, not re-evaluated.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iSeriesID = 37 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' With AndAlso, IsVisible is only called once the series, size and glass-answer
                ' checks have already passed.
                bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsCasementAwningPicture Then
                        oWInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsCasementAwningPicture = False
                    End If
                    bApplyRule = oWInfo.CF_IsCasementAwningPicture
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsImpact Then
                        oWInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsImpact = False
                    End If
                    bApplyRule = Not oWInfo.CF_IsImpact
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 1 passed: a lookup in the "WindquestCS-AWPictureInsDeduct-NonImpact" table with
            ' RoundFirst.Match is added to the current Base Price. For example, if Base Price is
            ' 300 and the lookup gives 12.5, Base Price becomes 312.5. The history entry then gets
            ' "+", the new total 312.5 and the raw 12.5.
            If bApplyRule Then
                tempPriceModA_F6 = DimensionalLookup(oContainer.ContainingUnit, Nothing, DimensionSets.WindowPriceMod, False, RoundFirst.Match, "WindquestCS-AWPictureInsDeduct-NonImpact", 0)
                tempPriceMod_F6 = tempPriceModA_F6
                tempPriceMod_F6 = tempPriceMod_F6 + oContainer.GetPriceModValue("Base Price")
                oContainer.SetPriceModValue("Base Price", tempPriceMod_F6)
                AddPricingHistory("Base Price", tempPriceMod_F6, i, -1, -1, -1, "+", 87528, tempPriceModA_F6, False)
            End If

            ' Rule 2 has a single chain: series 32, not "Oversized", "Insulated" glass with a
            ' visible glass question, IsLooseFrameOrSash false, IsLooseGlass false, IsSlidingDoor
            ' true and KVWPocketReplacement false.
            bApplyRule = (oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
            If bApplyRule Then
                If oWInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplyRule = Not oWInfo.CF_IsLooseFrameOrSash
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_IsLooseGlass Then
                    oWInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyRule = Not oWInfo.CF_IsLooseGlass
            End If
            ' IsSlidingDoor is the only positive condition in this chain; the other three must all
            ' be false.
            If bApplyRule Then
                If oWInfo.CFNotSet_IsSlidingDoor Then
                    oWInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsSlidingDoor = False
                End If
                bApplyRule = oWInfo.CF_IsSlidingDoor
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_KVWPocketReplacement Then
                    oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyRule = Not oWInfo.CF_KVWPocketReplacement
            End If
            ' Unlike the Base Price rules, this one replaces "Insulated Glass Deduct" with the
            ' lookup amount rather than adding to it, and logs "=". Rules 4 and 6 write the same
            ' key, so a window passing more than one of them keeps the value of the last rule that
            ' passed.
            If bApplyRule Then
                ' This lookup uses RoundFirst.LimitFixed, while rule 1 uses RoundFirst.Match. The
                ' same "LatitudeSPInsDeduct" table is read again by rule 3.
                tempPriceModA_F6 = DimensionalLookup(oContainer.ContainingUnit, Nothing, DimensionSets.WindowPriceMod, False, RoundFirst.LimitFixed, "LatitudeSPInsDeduct", 0)
                tempPriceMod_F6 = tempPriceModA_F6
                oContainer.SetPriceModValue("Insulated Glass Deduct", tempPriceMod_F6)
                AddPricingHistory("Insulated Glass Deduct", tempPriceMod_F6, i, -1, -1, -1, "=", 87529, tempPriceModA_F6, False)
            End If

            ' Rule 3, first alternative: series 32, not "Oversized", IsLooseFrame true,
            ' IsSlidingDoor true and KVWPocketReplacement false. There is no glass-answer test in
            ' this alternative.
            bApplyRule = (oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bApplyRule Then
                If oWInfo.CFNotSet_IsLooseFrame Then
                    oWInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyRule = oWInfo.CF_IsLooseFrame
            End If
            ' IsSlidingDoor may already be cached by rule 2 for this window; if so, no
            ' CustomCondition call happens here.
            If bApplyRule Then
                If oWInfo.CFNotSet_IsSlidingDoor Then
                    oWInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsSlidingDoor = False
                End If
                bApplyRule = oWInfo.CF_IsSlidingDoor
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_KVWPocketReplacement Then
                    oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyRule = Not oWInfo.CF_KVWPocketReplacement
            End If
            ' Rule 3, second alternative: "Insulated" visible glass with IsLooseSash true instead
            ' of IsLooseFrame, plus sliding door and not KVWPocketReplacement.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
                If bApplyRule Then
                    ' IsLooseSash is cached separately from IsLooseFrameOrSash, which rule 2 used.
                    ' The two flags are independent, and evaluating one does not set the other.
                    If oWInfo.CFNotSet_IsLooseSash Then
                        oWInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsLooseSash = False
                    End If
                    bApplyRule = oWInfo.CF_IsLooseSash
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsSlidingDoor Then
                        oWInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bApplyRule = oWInfo.CF_IsSlidingDoor
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 3, third alternative: the same as the second but with glass answer "No Glass".
            ' A series 32 sliding door with a loose sash and no glass therefore fails the first
            ' two alternatives and can pass here.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsLooseSash Then
                        oWInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsLooseSash = False
                    End If
                    bApplyRule = oWInfo.CF_IsLooseSash
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsSlidingDoor Then
                        oWInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bApplyRule = oWInfo.CF_IsSlidingDoor
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Any of the three alternatives leads here. The "LatitudeSPInsDeduct" amount is added
            ' to Base Price on top of whatever rule 1 left there. For example, a Base Price of 500
            ' and a lookup of 20 give 520, which is both stored and logged.
            If bApplyRule Then
                tempPriceModA_F6 = DimensionalLookup(oContainer.ContainingUnit, Nothing, DimensionSets.WindowPriceMod, False, RoundFirst.LimitFixed, "LatitudeSPInsDeduct", 0)
                tempPriceMod_F6 = tempPriceModA_F6
                tempPriceMod_F6 = tempPriceMod_F6 + oContainer.GetPriceModValue("Base Price")
                oContainer.SetPriceModValue("Base Price", tempPriceMod_F6)
                AddPricingHistory("Base Price", tempPriceMod_F6, i, -1, -1, -1, "+", 87530, tempPriceModA_F6, False)
            End If

            ' Rule 4, first alternative: a rectangular window of series 32, not "Oversized", with
            ' "Insulated" visible glass. It must be a double-hung transom, not have loose glass,
            ' and not be a KVWPocketReplacement. The shape test comes first, so a non-rectangular
            ' window stops before any other check.
            bApplyRule = (oWInfo.iShape = WindowTypes.Rectangle AndAlso oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
            If bApplyRule Then
                If oWInfo.CFNotSet_IsDoubleHungTransom Then
                    oWInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bApplyRule = oWInfo.CF_IsDoubleHungTransom
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_IsLooseGlass Then
                    oWInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsLooseGlass = False
                End If
                ' IsLooseGlass may already have been cached by rule 2 for this window.
                bApplyRule = Not oWInfo.CF_IsLooseGlass
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_KVWPocketReplacement Then
                    oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyRule = Not oWInfo.CF_KVWPocketReplacement
            End If
            ' Rule 4, second alternative: this drops the rectangle requirement and instead needs
            ' IsStandardRoundTop true after the transom and loose-glass checks. Non-rectangular
            ' round-top transoms with insulated glass reach the rule this way.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsDoubleHungTransom Then
                        oWInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bApplyRule = oWInfo.CF_IsDoubleHungTransom
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsLooseGlass Then
                        oWInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bApplyRule = Not oWInfo.CF_IsLooseGlass
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsStandardRoundTop Then
                        oWInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApplyRule = oWInfo.CF_IsStandardRoundTop
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' This overwrites "Insulated Glass Deduct" with the "LatitudeDHTInsDeduct" amount,
            ' replacing any value rule 2 set for the same window earlier in this pass.
            If bApplyRule Then
                tempPriceModA_F6 = DimensionalLookup(oContainer.ContainingUnit, Nothing, DimensionSets.WindowPriceMod, False, RoundFirst.LimitFixed, "LatitudeDHTInsDeduct", 0)
                tempPriceMod_F6 = tempPriceModA_F6
                oContainer.SetPriceModValue("Insulated Glass Deduct", tempPriceMod_F6)
                AddPricingHistory("Insulated Glass Deduct", tempPriceMod_F6, i, -1, -1, -1, "=", 87531, tempPriceModA_F6, False)
            End If

            ' Rule 5, first of four alternatives: a rectangle of series 32, not "Oversized", that
            ' is a double-hung transom with a loose frame and is not a KVWPocketReplacement. No
            ' glass answer is tested here.
            bApplyRule = (oWInfo.iShape = WindowTypes.Rectangle AndAlso oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bApplyRule Then
                If oWInfo.CFNotSet_IsDoubleHungTransom Then
                    oWInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsDoubleHungTransom = False
                End If
                bApplyRule = oWInfo.CF_IsDoubleHungTransom
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_IsLooseFrame Then
                    oWInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyRule = oWInfo.CF_IsLooseFrame
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_KVWPocketReplacement Then
                    oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyRule = Not oWInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative: any shape of series 32, not "Oversized", that is a double-hung
            ' transom with a loose frame and a standard round top, and is not a
            ' KVWPocketReplacement.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsDoubleHungTransom Then
                        oWInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bApplyRule = oWInfo.CF_IsDoubleHungTransom
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsLooseFrame Then
                        oWInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bApplyRule = oWInfo.CF_IsLooseFrame
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsStandardRoundTop Then
                        oWInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApplyRule = oWInfo.CF_IsStandardRoundTop
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: a rectangle of series 32, not "Oversized", with visible "No
            ' Glass", that is a double-hung transom and not a KVWPocketReplacement. No loose-frame
            ' test applies here.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iShape = WindowTypes.Rectangle AndAlso oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsDoubleHungTransom Then
                        oWInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bApplyRule = oWInfo.CF_IsDoubleHungTransom
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Fourth alternative: like the third but for any shape, provided IsStandardRoundTop is
            ' true. Each alternative is only reached when every earlier one left bApplyRule False.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsDoubleHungTransom Then
                        oWInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bApplyRule = oWInfo.CF_IsDoubleHungTransom
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsStandardRoundTop Then
                        oWInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApplyRule = oWInfo.CF_IsStandardRoundTop
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Any of the four alternatives adds the "LatitudeDHTInsDeduct" amount to the running
            ' Base Price. For example, if rule 3 left 520 and this lookup gives 15, 535 is stored
            ' and logged with the raw 15.
            If bApplyRule Then
                tempPriceModA_F6 = DimensionalLookup(oContainer.ContainingUnit, Nothing, DimensionSets.WindowPriceMod, False, RoundFirst.LimitFixed, "LatitudeDHTInsDeduct", 0)
                tempPriceMod_F6 = tempPriceModA_F6
                tempPriceMod_F6 = tempPriceMod_F6 + oContainer.GetPriceModValue("Base Price")
                oContainer.SetPriceModValue("Base Price", tempPriceMod_F6)
                AddPricingHistory("Base Price", tempPriceMod_F6, i, -1, -1, -1, "+", 87532, tempPriceModA_F6, False)
            End If

            ' Rule 6, first of three alternatives: a rectangle of series 32, not "Oversized", with
            ' visible "Insulated" glass, no loose glass, a single-hung transom and not a
            ' KVWPocketReplacement. The loose-glass check comes before the transom check here,
            ' unlike rule 4.
            bApplyRule = (oWInfo.iShape = WindowTypes.Rectangle AndAlso oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
            If bApplyRule Then
                If oWInfo.CFNotSet_IsLooseGlass Then
                    oWInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyRule = Not oWInfo.CF_IsLooseGlass
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_IsSingleHungTransom Then
                    oWInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bApplyRule = oWInfo.CF_IsSingleHungTransom
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_KVWPocketReplacement Then
                    oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyRule = Not oWInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative: any shape, otherwise like the first, but it also needs
            ' IsStandardRoundTop true before the KVWPocketReplacement check.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsLooseGlass Then
                        oWInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bApplyRule = Not oWInfo.CF_IsLooseGlass
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsSingleHungTransom Then
                        oWInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bApplyRule = oWInfo.CF_IsSingleHungTransom
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsStandardRoundTop Then
                        oWInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApplyRule = oWInfo.CF_IsStandardRoundTop
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: a rectangle with glass answer "Single Glazed", otherwise like the
            ' first. It is the only test in this method that accepts "Single Glazed", and it still
            ' writes the "Insulated Glass Deduct" key.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iShape = WindowTypes.Rectangle AndAlso oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "Single Glazed" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsLooseGlass Then
                        oWInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bApplyRule = Not oWInfo.CF_IsLooseGlass
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsSingleHungTransom Then
                        oWInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bApplyRule = oWInfo.CF_IsSingleHungTransom
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' This sets "Insulated Glass Deduct" to the "LatitudeSHTInsDeduct" amount. Rule 6 runs
            ' after rules 2 and 4, so a window that passed more than one of them ends up with this
            ' rule's value.
            If bApplyRule Then
                tempPriceModA_F6 = DimensionalLookup(oContainer.ContainingUnit, Nothing, DimensionSets.WindowPriceMod, False, RoundFirst.LimitFixed, "LatitudeSHTInsDeduct", 0)
                tempPriceMod_F6 = tempPriceModA_F6
                oContainer.SetPriceModValue("Insulated Glass Deduct", tempPriceMod_F6)
                AddPricingHistory("Insulated Glass Deduct", tempPriceMod_F6, i, -1, -1, -1, "=", 87533, tempPriceModA_F6, False)
            End If

            ' Rule 7, first of four alternatives, mirrors rule 5 with IsSingleHungTransom in place
            ' of IsDoubleHungTransom: a rectangle of series 32, not "Oversized", with a loose
            ' frame, a single-hung transom and not a KVWPocketReplacement.
            bApplyRule = (oWInfo.iShape = WindowTypes.Rectangle AndAlso oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bApplyRule Then
                If oWInfo.CFNotSet_IsLooseFrame Then
                    oWInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyRule = oWInfo.CF_IsLooseFrame
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_IsSingleHungTransom Then
                    oWInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_IsSingleHungTransom = False
                End If
                bApplyRule = oWInfo.CF_IsSingleHungTransom
            End If
            If bApplyRule Then
                If oWInfo.CFNotSet_KVWPocketReplacement Then
                    oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyRule = Not oWInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative: any shape with a loose frame, a single-hung transom and a
            ' standard round top, and not a KVWPocketReplacement.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsLooseFrame Then
                        oWInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bApplyRule = oWInfo.CF_IsLooseFrame
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsSingleHungTransom Then
                        oWInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bApplyRule = oWInfo.CF_IsSingleHungTransom
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsStandardRoundTop Then
                        oWInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApplyRule = oWInfo.CF_IsStandardRoundTop
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: a rectangle with visible "No Glass" that is a single-hung transom
            ' and not a KVWPocketReplacement.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iShape = WindowTypes.Rectangle AndAlso oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsSingleHungTransom Then
                        oWInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bApplyRule = oWInfo.CF_IsSingleHungTransom
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Fourth alternative: like the third but any shape, provided IsStandardRoundTop is
            ' true. IsStandardRoundTop and IsSingleHungTransom are usually cached by rule 6
            ' already, so this chain often calls CustomCondition only for conditions rule 6 never
            ' reached.
            If Not bApplyRule Then
                bApplyRule = (oWInfo.iSeriesID = 32 AndAlso oWInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyRule = (bApplyRule AndAlso oWInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWInfo.Q23_Glass_Glass))
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsSingleHungTransom Then
                        oWInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bApplyRule = oWInfo.CF_IsSingleHungTransom
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_IsStandardRoundTop Then
                        oWInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApplyRule = oWInfo.CF_IsStandardRoundTop
                End If
                If bApplyRule Then
                    If oWInfo.CFNotSet_KVWPocketReplacement Then
                        oWInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyRule = Not oWInfo.CF_KVWPocketReplacement
                End If
            End If
            ' This is the last Base Price addition for the window. The "LatitudeSHTInsDeduct"
            ' amount is added to the total built up by rules 1, 3 and 5, and the history entry
            ' records that final running total.
            If bApplyRule Then
                tempPriceModA_F6 = DimensionalLookup(oContainer.ContainingUnit, Nothing, DimensionSets.WindowPriceMod, False, RoundFirst.LimitFixed, "LatitudeSHTInsDeduct", 0)
                tempPriceMod_F6 = tempPriceModA_F6
                tempPriceMod_F6 = tempPriceMod_F6 + oContainer.GetPriceModValue("Base Price")
                oContainer.SetPriceModValue("Base Price", tempPriceMod_F6)
                AddPricingHistory("Base Price", tempPriceMod_F6, i, -1, -1, -1, "+", 87534, tempPriceModA_F6, False)
            End If
        Next
    End Sub
#End Region

End Class
