' Applies series 32 and series 37 glass-deduct and base-price adjustments to each window's
' price-mod container, one window at a time. For each window index, it pairs the container in
' m_lUnitPriceMods with the window info at the same index and looks for the first window set that
' holds that window. It then runs nine rules in a fixed order. Each rule is a chain of AndAlso
' field tests followed by named custom conditions; each condition is evaluated through
' CustomCondition at most once per window and cached on the window info, so later rules reuse
' earlier answers. A passing rule either assigns a dimensional lookup result to "Insulated Glass
' Deduct" or adds it to "Base Price", and records the step with AddPricingHistory.
Imports WeltaRia.Data
Imports System.Math
Imports ZALDETIA.Framework.ErrorReporting
Imports System.Enum


Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing


    ''' <summary>
    ''' Processes windows 0 to iWindowCount - 1; with zero windows nothing is read or written. Index
    ''' i must refer to the same window in lWinInfos, lGaInfos and m_lUnitPriceMods, and each of
    ''' these needs at least iWindowCount entries. lWsInfos needs at least iWindowsetCount entries.
    ''' Rule order matters. The "=" rules overwrite "Insulated Glass Deduct", so if two of them pass
    ''' for one window, the later value stays. The "+" rules build on whatever "Base Price" already
    ''' holds, including amounts set by earlier code or by earlier rules here.
    ''' </summary>
    <WeltaRia.JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S128(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' dimVal carries the lookup result and, in the "+" rules, the new running total. dimRound
        ' keeps the bare lookup result, so each history entry can show both the amount applied and
        ' the value that results.
        Dim dimVal, dimRound As Single
        Dim curWinGrilleApp As GrilleAppInfo_PB8
        ' Each rule resets bApplyMod from the field tests and then narrows it step by step. Once
        ' it is false, every later step of that pass is skipped, so no custom condition is
        ' evaluated after an earlier test has already failed.
        Dim bApplyMod As Boolean
        Dim curPriceMod As PriceModContainer
        Dim curWindowInfo As WindowInfo_PB8
        Dim curWinsetInfo As WindowSetInfo_PB8 = Nothing

        Dim iWindow As Integer
        ' Each iteration is independent apart from what the shared containers and window infos
        ' already hold. Every rule below recomputes bApplyMod from scratch, so no rule's outcome
        ' depends on whether a previous rule applied.
        For iWindow = 0 To iWindowCount - 1
            ' The container at the same index as the window receives every value set below. It
            ' also supplies ContainingUnit to DimensionalLookup and is the context wrapped into
            ' each CustomCondition call together with m_iPriceBookID.
            curPriceMod = m_lUnitPriceMods.Item(iWindow)
            curWindowInfo = lWinInfos(iWindow)
            curWinGrilleApp = lGaInfos(iWindow)

            Dim iWindowSet As Integer
            ' Linear search over the window sets, testing whether each set contains this window
            ' object. Exit For makes the first set in array order win if a window appears in more
            ' than one set.
            For iWindowSet = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowSet).windowSet.Windows.Contains(curWindowInfo.oWindow) Then
                    'match found

                    curWinsetInfo = lWsInfos(iWindowSet)
                    Exit For
                End If
            Next

            ' Rule 1: series 32 Insulated Glass Deduct where IsPictureSlider holds. The cheap
            ' field tests come first, so a non-series-32 or Oversized unit never triggers a
            ' CustomCondition call in this rule. For example, a series 37 window makes this false
            ' at once. The Single Glazed pass below then also fails on the same series test.
            bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' The glass answer counts only while its question is visible. AndAlso skips the
            ' IsVisible call when the answer does not match.
            bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
            If bApplyMod Then
                ' Lazy cache: while CFNotSet_IsLooseFrameOrSash is set, the first rule to reach
                ' this point calls CustomCondition, stores the result in CF_IsLooseFrameOrSash and
                ' clears the flag. Every later check of the same condition for this window reads
                ' the stored value. Each named condition therefore costs at most one
                ' CustomCondition call per window, and a condition that is never reached is never
                ' evaluated. Every other CFNotSet_/CF_ pair below follows the same pattern.
                If curWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    curWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' This deduct applies only when IsLooseFrameOrSash is false.
                bApplyMod = Not curWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseGlass Then
                    curWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' A true IsLooseGlass also excludes the deduct.
                bApplyMod = Not curWindowInfo.CF_IsLooseGlass
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsPictureSlider Then
                    curWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsPictureSlider = False
                End If
                ' Unlike the two exclusions above, this step requires the condition to be true.
                bApplyMod = curWindowInfo.CF_IsPictureSlider
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                    curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                ' Every pass of every rule in this method ends with this exclusion, so a window
                ' for which KVWPocketReplacement holds receives none of these adjustments.
                bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
            End If
            ' Fallback pass, tried only when the insulated pass failed. Its tests are identical
            ' except that the glass answer must be Single Glazed. Together the two passes act as
            ' one rule that accepts either answer. Only one of them can get past the glass test,
            ' because the answer cannot equal both. A window answering Single Glazed therefore
            ' failed the first pass before any custom condition, and its conditions are first
            ' computed here.
            If bApplyMod = False Then
                bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Single Glazed" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        curWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bApplyMod = Not curWindowInfo.CF_IsLooseFrameOrSash
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsLooseGlass Then
                        curWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bApplyMod = Not curWindowInfo.CF_IsLooseGlass
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsPictureSlider Then
                        curWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsPictureSlider = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsPictureSlider
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                        curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Reached when either pass succeeded.
            If bApplyMod Then
                ' Looks up the LatitudePSLInsDeduct entry in the Latitude dimension set for the
                ' container's unit, passing RoundFirst.Height and the final 0 through as given.
                dimVal = DimensionalLookup(curPriceMod.ContainingUnit, Nothing, DimensionSets.Latitude, False, RoundFirst.Height, "LatitudePSLInsDeduct", 0)
                dimRound = dimVal
                ' Assigns rather than adds, so any earlier Insulated Glass Deduct value on this
                ' container is replaced. With a lookup of 18.5, the deduct becomes 18.5 whatever
                ' it held before. The history then records 18.5 as both the value and the amount,
                ' with the "=" operator.
                curPriceMod.SetPriceModValue("Insulated Glass Deduct", dimVal)
                ' The three -1 arguments are the same for every rule in this method. 87563 is this
                ' rule's own number, and each later rule passes the next number, up to 87571.
                AddPricingHistory("Insulated Glass Deduct", dimVal, iWindow, -1, -1, -1, "=", 87563, dimRound, False)
            End If

            ' Rule 2: series 32 Base Price add for picture sliders, in three passes. The first
            ' pass has no glass test at all, so a unit for which IsLooseFrame holds qualifies
            ' regardless of glass. Only if that pass fails are IsLooseSash units tried, first with
            ' Insulated glass and then with Single Glazed glass.
            bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseFrame Then
                    curWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                ' The cached IsLooseFrame value is shared with rules 4, 6 and 8, which ask the
                ' same question later.
                bApplyMod = curWindowInfo.CF_IsLooseFrame
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsPictureSlider Then
                    curWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsPictureSlider = False
                End If
                bApplyMod = curWindowInfo.CF_IsPictureSlider
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                    curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
            End If
            ' A loose-frame window that failed the first pass on IsPictureSlider reaches this pass
            ' with that condition already cached as false. If it also gets past the glass and
            ' IsLooseSash tests, it fails here again without another CustomCondition call.
            If bApplyMod = False Then
                bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsLooseSash Then
                        curWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsLooseSash
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsPictureSlider Then
                        curWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsPictureSlider = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsPictureSlider
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                        curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third pass, identical to the second except that it requires the Single Glazed
            ' answer. As in rule 1, at most one of passes two and three can get past the glass
            ' test.
            If bApplyMod = False Then
                bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Single Glazed" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsLooseSash Then
                        curWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsLooseSash
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsPictureSlider Then
                        curWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsPictureSlider = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsPictureSlider
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                        curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Any one of the three passes is enough to apply the add.
            If bApplyMod Then
                dimVal = DimensionalLookup(curPriceMod.ContainingUnit, Nothing, DimensionSets.Latitude, False, RoundFirst.Height, "LatitudePSLInsDeduct", 0)
                dimRound = dimVal
                ' Read-modify-write on Base Price. With a current Base Price of 500 and a lookup
                ' of 40, dimVal becomes 540 and is stored, while dimRound keeps 40. The read
                ' happens at this moment, so it includes amounts added earlier for this container.
                dimVal = dimVal + curPriceMod.GetPriceModValue("Base Price")
                curPriceMod.SetPriceModValue("Base Price", dimVal)
                ' History gets the new total (540 in the example) with the "+" operator and the 40
                ' applied.
                AddPricingHistory("Base Price", dimVal, iWindow, -1, -1, -1, "+", 87564, dimRound, False)
            End If

            ' Rule 3: series 32 Insulated Glass Deduct where IsSingleHungStudio holds. It mirrors
            ' rule 1, but only IsLooseGlass is excluded here; IsLooseFrameOrSash is not checked.
            bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseGlass Then
                    curWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyMod = Not curWindowInfo.CF_IsLooseGlass
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsSingleHungStudio Then
                    curWindowInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsSingleHungStudio = False
                End If
                bApplyMod = curWindowInfo.CF_IsSingleHungStudio
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                    curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
            End If
            ' Single Glazed fallback for rule 3, reusing any conditions cached by the rules above.
            If bApplyMod = False Then
                bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Single Glazed" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsLooseGlass Then
                        curWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bApplyMod = Not curWindowInfo.CF_IsLooseGlass
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsSingleHungStudio Then
                        curWindowInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsSingleHungStudio
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                        curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Reached when either glass pass of rule 3 succeeded.
            If bApplyMod Then
                ' Uses the LatitudeSHSInsDeduct entry. If rule 1 also passed for this window, this
                ' value replaces rule 1's deduct, because both rules assign the same key.
                dimVal = DimensionalLookup(curPriceMod.ContainingUnit, Nothing, DimensionSets.Latitude, False, RoundFirst.Height, "LatitudeSHSInsDeduct", 0)
                dimRound = dimVal
                curPriceMod.SetPriceModValue("Insulated Glass Deduct", dimVal)
                AddPricingHistory("Insulated Glass Deduct", dimVal, iWindow, -1, -1, -1, "=", 87565, dimRound, False)
            End If

            ' Rule 4: series 32 Base Price add where IsSingleHungStudio holds. A unit for which
            ' IsLooseFrame holds qualifies with any glass. Otherwise, a unit answering No Glass
            ' with its glass question visible qualifies, with no loose frame or loose sash
            ' condition at all.
            bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseFrame Then
                    curWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyMod = curWindowInfo.CF_IsLooseFrame
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsSingleHungStudio Then
                    curWindowInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsSingleHungStudio = False
                End If
                bApplyMod = curWindowInfo.CF_IsSingleHungStudio
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                    curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
            End If
            If bApplyMod = False Then
                bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' This is the only pass in this method that accepts the No Glass answer.
                bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsSingleHungStudio Then
                        curWindowInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsSingleHungStudio
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                        curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Either pass applies the add.
            If bApplyMod Then
                dimVal = DimensionalLookup(curPriceMod.ContainingUnit, Nothing, DimensionSets.Latitude, False, RoundFirst.Height, "LatitudeSHSInsDeduct", 0)
                dimRound = dimVal
                ' Adds the same LatitudeSHSInsDeduct amount that rule 3 assigns as a deduct, but
                ' here it accumulates onto Base Price. For example, 540 plus a lookup of 12 stores
                ' 552.
                dimVal = dimVal + curPriceMod.GetPriceModValue("Base Price")
                curPriceMod.SetPriceModValue("Base Price", dimVal)
                AddPricingHistory("Base Price", dimVal, iWindow, -1, -1, -1, "+", 87566, dimRound, False)
            End If

            ' Rule 5: series 37 Insulated Glass Deduct for impact units. It has a single pass and
            ' the longest chain: insulated visible glass, IsImpact, no loose frame or sash, no
            ' loose glass, IsRectangle, IsSingleHung, IsWindquestSHPricedAsUI false and
            ' KVWPocketReplacement false. No series 37 rule in this method has a Single Glazed
            ' pass.
            bApplyMod = (curWindowInfo.iSeriesID = 37) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsImpact Then
                    curWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsImpact = False
                End If
                ' The first custom condition asked of a series 37 window, so rules 6 and 9 read
                ' this cached value.
                bApplyMod = curWindowInfo.CF_IsImpact
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    curWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplyMod = Not curWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseGlass Then
                    curWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyMod = Not curWindowInfo.CF_IsLooseGlass
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsRectangle Then
                    curWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsRectangle = False
                End If
                bApplyMod = curWindowInfo.CF_IsRectangle
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsSingleHung Then
                    curWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsSingleHung = False
                End If
                bApplyMod = curWindowInfo.CF_IsSingleHung
            End If
            ' Only this rule checks IsWindquestSHPricedAsUI; rule 9, the non-impact counterpart,
            ' does not.
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                    curWindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                End If
                bApplyMod = Not curWindowInfo.CF_IsWindquestSHPricedAsUI
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                    curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
            End If
            If bApplyMod Then
                ' Uses the impact entry with RoundFirst.Height, as rules 1 to 8 do; rule 9 passes
                ' RoundFirst.NominalSize instead.
                dimVal = DimensionalLookup(curPriceMod.ContainingUnit, Nothing, DimensionSets.Latitude, False, RoundFirst.Height, "WindquestSHInsDeduct-Impact", 0)
                dimRound = dimVal
                ' Series 32 and 37 are exclusive, so this value cannot replace a deduct set by
                ' rules 1 or 3 for the same window.
                curPriceMod.SetPriceModValue("Insulated Glass Deduct", dimVal)
                AddPricingHistory("Insulated Glass Deduct", dimVal, iWindow, -1, -1, -1, "=", 87567, dimRound, False)
            End If

            ' Rule 6: series 37 Base Price add for impact single hung units. One for which
            ' IsLooseFrame holds qualifies with any glass. Otherwise, one for which IsLooseSash
            ' holds qualifies if its glass is insulated and visible.
            bApplyMod = (curWindowInfo.iSeriesID = 37) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsImpact Then
                    curWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsImpact = False
                End If
                bApplyMod = curWindowInfo.CF_IsImpact
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseFrame Then
                    curWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyMod = curWindowInfo.CF_IsLooseFrame
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsSingleHung Then
                    curWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsSingleHung = False
                End If
                bApplyMod = curWindowInfo.CF_IsSingleHung
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                    curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
            End If
            ' Fallback pass. Whenever the first pass got past the series test, IsImpact is already
            ' cached, so no second CustomCondition call is made for it.
            If bApplyMod = False Then
                bApplyMod = (curWindowInfo.iSeriesID = 37) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsImpact Then
                        curWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsImpact = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsImpact
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsLooseSash Then
                        curWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsLooseSash
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsSingleHung Then
                        curWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsSingleHung
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                        curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Either pass applies the add.
            If bApplyMod Then
                dimVal = DimensionalLookup(curPriceMod.ContainingUnit, Nothing, DimensionSets.Latitude, False, RoundFirst.Height, "WindquestSHInsDeduct-Impact", 0)
                dimRound = dimVal
                ' Accumulates onto Base Price, as rule 2 does, reading the value as it stands
                ' after any earlier adds.
                dimVal = dimVal + curPriceMod.GetPriceModValue("Base Price")
                curPriceMod.SetPriceModValue("Base Price", dimVal)
                AddPricingHistory("Base Price", dimVal, iWindow, -1, -1, -1, "+", 87568, dimRound, False)
            End If

            ' Rule 7: series 32 Insulated Glass Deduct where IsTripleSlider holds. It follows rule
            ' 1 but has no Single Glazed fallback, so only insulated visible glass qualifies.
            bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    curWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplyMod = Not curWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseGlass Then
                    curWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyMod = Not curWindowInfo.CF_IsLooseGlass
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsTripleSlider Then
                    curWindowInfo.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsTripleSlider = False
                End If
                bApplyMod = curWindowInfo.CF_IsTripleSlider
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                    curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
            End If
            ' Applies after the single pass succeeds.
            If bApplyMod Then
                dimVal = DimensionalLookup(curPriceMod.ContainingUnit, Nothing, DimensionSets.Latitude, False, RoundFirst.Height, "LatitudeTSLInsDeduct", 0)
                dimRound = dimVal
                ' Assigns the LatitudeTSLInsDeduct result, replacing any deduct set for this
                ' window by rules 1 or 3.
                curPriceMod.SetPriceModValue("Insulated Glass Deduct", dimVal)
                AddPricingHistory("Insulated Glass Deduct", dimVal, iWindow, -1, -1, -1, "=", 87569, dimRound, False)
            End If

            ' Rule 8: series 32 Base Price add where IsTripleSlider holds. Loose frame qualifies
            ' with any glass, else loose sash with insulated visible glass. Unlike rule 2, there
            ' is no Single Glazed loose sash pass.
            bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseFrame Then
                    curWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                bApplyMod = curWindowInfo.CF_IsLooseFrame
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsTripleSlider Then
                    curWindowInfo.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsTripleSlider = False
                End If
                bApplyMod = curWindowInfo.CF_IsTripleSlider
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                    curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
            End If
            ' The IsTripleSlider value may already be cached by rule 7 or by the first pass above.
            If bApplyMod = False Then
                bApplyMod = (curWindowInfo.iSeriesID = 32) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsLooseSash Then
                        curWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsLooseSash
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_IsTripleSlider Then
                        curWindowInfo.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_IsTripleSlider = False
                    End If
                    bApplyMod = curWindowInfo.CF_IsTripleSlider
                End If
                If bApplyMod Then
                    If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                        curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                        curWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Either pass applies the add.
            If bApplyMod Then
                dimVal = DimensionalLookup(curPriceMod.ContainingUnit, Nothing, DimensionSets.Latitude, False, RoundFirst.Height, "LatitudeTSLInsDeduct", 0)
                dimRound = dimVal
                ' Accumulates as in rules 2, 4 and 6. A window passing several of these rules gets
                ' every amount added in turn.
                dimVal = dimVal + curPriceMod.GetPriceModValue("Base Price")
                curPriceMod.SetPriceModValue("Base Price", dimVal)
                AddPricingHistory("Base Price", dimVal, iWindow, -1, -1, -1, "+", 87570, dimRound, False)
            End If

            ' Rule 9: series 37 Insulated Glass Deduct for non-impact units. It uses the same
            ' chain as rule 5, except that IsImpact must be false and there is no
            ' IsWindquestSHPricedAsUI check.
            bApplyMod = (curWindowInfo.iSeriesID = 37) AndAlso (curWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bApplyMod = bApplyMod AndAlso curWindowInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(curWindowInfo.Q23_Glass_Glass)
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsImpact Then
                    curWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsImpact = False
                End If
                ' Negated here but required true in rule 5. Both rules read the same cached
                ' CF_IsImpact, so they can never both pass for one window and never overwrite each
                ' other's deduct.
                bApplyMod = Not curWindowInfo.CF_IsImpact
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    curWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApplyMod = Not curWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsLooseGlass Then
                    curWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bApplyMod = Not curWindowInfo.CF_IsLooseGlass
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsRectangle Then
                    curWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsRectangle = False
                End If
                bApplyMod = curWindowInfo.CF_IsRectangle
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_IsSingleHung Then
                    curWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_IsSingleHung = False
                End If
                bApplyMod = curWindowInfo.CF_IsSingleHung
            End If
            If bApplyMod Then
                If curWindowInfo.CFNotSet_KVWPocketReplacement Then
                    curWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(curPriceMod, m_iPriceBookID))
                    curWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bApplyMod = Not curWindowInfo.CF_KVWPocketReplacement
            End If
            If bApplyMod Then
                ' Uses the non-impact entry with RoundFirst.NominalSize, the only lookup in this
                ' method that does not pass RoundFirst.Height.
                dimVal = DimensionalLookup(curPriceMod.ContainingUnit, Nothing, DimensionSets.Latitude, False, RoundFirst.NominalSize, "WindquestSHInsDeduct-NonImpact", 0)
                dimRound = dimVal
                ' As the last rule, a passing series 37 non-impact window ends this method with
                ' this Insulated Glass Deduct value on its container.
                curPriceMod.SetPriceModValue("Insulated Glass Deduct", dimVal)
                AddPricingHistory("Insulated Glass Deduct", dimVal, iWindow, -1, -1, -1, "=", 87571, dimRound, False)
            End If
        Next
    End Sub


End Class
