' Applies a fixed sequence of ten conditional glass price adjustments to every window in a pricing
' run. For each window index it pairs the unit's price-mod container with its window info and
' finds the window set that holds the window. It then runs the blocks in order. Each block tests
' the series, nominal size, glass and performance answers, then a chain of named custom conditions
' whose results are cached on the window info through CFNotSet_/CF_ field pairs. A matching block
' either overwrites "Insulated Glass Deduct" with a dimensional lookup value or adds that value
' onto "Base Price", and logs the change through AddPricingHistory.
Imports System.Runtime.CompilerServices

#Region "Imported Namespaces"
Imports WeltaRia.PKLibrary.Template_Pricing
Imports System.Math
Imports ZALDETIA.DataServices.Faults
Imports WeltaRia.DependencyEngine.Service
Imports WeltaRia.RuleEngine.Extensions
Imports ZALDETIA.BusinessLayer
#End Region

Partial Public Class GeneratedScript_Pricing
Inherits NonCS_Pricing

#Region "Protected Methods"

#If True Then
    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1, and m_lUnitPriceMods, lWinInfos and lGaInfos are all
    ''' read at the same index, so each needs at least iWindowCount entries or the indexing throws.
    ''' A count of zero leaves every container untouched. The blocks below run in fixed order
    ''' against the same container. A later "=" block replaces the "Insulated Glass Deduct" an
    ''' earlier one set, while "+" blocks add onto "Base Price" cumulatively.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB8_S122(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' dOut carries the running value that gets written back, and dOut2 keeps the bare lookup
        ' amount so the history entry can record both. Both are Single, so sums are done in single
        ' precision.
        Dim dOut, dOut2 As Single
        Dim oGAInfo As GrilleAppInfo_PB8
        Dim bIsCFMet As Boolean
        Dim PriceModContainer As NonCS_Pricing.PriceModContainer
        Dim oWinInfo As WindowInfo_PB8
        Dim iCurrentWindowIterator As Integer

        ' Declared outside the window loop, so if no window set contains the current window, it
        ' keeps the set found for the previous window, or Nothing on the first one.
        Dim oWSInfo As WindowSetInfo_PB8 = Nothing
        For iCurrentWindowIterator = 0 To iWindowCount - 1 Step 1
            ' The container at this index holds the named price mods, such as "Base Price" and
            ' "Insulated Glass Deduct", that every block below reads and writes for this window.
            PriceModContainer = m_lUnitPriceMods(iCurrentWindowIterator)
            oWinInfo = lWinInfos(iCurrentWindowIterator)
            oGAInfo = lGaInfos(iCurrentWindowIterator)

            Dim iCurrentWindowSetIterator As Integer
            For iCurrentWindowSetIterator = 0 To iWindowsetCount - 1 Step 1
                ' Linear search over the first iWindowsetCount sets; the first set whose Windows
                ' collection contains this window wins, and Exit For stops at it.
                If lWsInfos(iCurrentWindowSetIterator).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWSInfo = lWsInfos(iCurrentWindowSetIterator)
                    Exit For
                End If
            Next

            ' Block 1 (87518), first form: series 37, not "Oversized", awning, impact and loose
            ' frame, and not a KVW pocket replacement. Each later test runs only while bIsCFMet is
            ' still True, so a failed test skips the remaining CustomCondition calls.
            bIsCFMet = (oWinInfo.iSeriesID = 37) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bIsCFMet Then
                ' Lazy cache: while CFNotSet_IsAwning is True, the condition has not been
                ' evaluated for this window. The first evaluation stores the result in CF_IsAwning
                ' and clears the flag, so every later block reuses it instead of calling
                ' CustomCondition again.
                If oWinInfo.CFNotSet_IsAwning Then
                    oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsAwning = False
                End If
                ' The chain result becomes the cached answer itself; a False here ends the first
                ' form and sends control to the alternate form below.
                bIsCFMet = oWinInfo.CF_IsAwning
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsImpact Then
                    oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsImpact = False
                End If
                bIsCFMet = oWinInfo.CF_IsImpact
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bIsCFMet = oWinInfo.CF_IsLooseFrame
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_KVWPocketReplacement Then
                    oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                ' KVWPocketReplacement is tested negated, and the same negated test closes every
                ' block in this method, so any window where it holds gets none of these
                ' adjustments.
                bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
            End If
            ' The alternate form runs only when the first form failed, so a window that satisfies
            ' both forms still gets the adjustment once.
            If Not bIsCFMet Then

                ' Series and size are re-tested because the first form may have failed anywhere in
                ' its chain. For a series 32 window this line fails at once and keeps the fallback
                ' from applying outside series 37.
                bIsCFMet = (oWinInfo.iSeriesID = 37) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bIsCFMet Then
                    ' The alternate form swaps the loose-frame test for insulated glass with a
                    ' visible glass question, plus loose sash. Awning and impact are already
                    ' cached from the first form, so they are not evaluated again.
                    bIsCFMet = (oWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWinInfo.Q23_Glass_Glass))
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsAwning Then
                        oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsAwning = False
                    End If
                    bIsCFMet = oWinInfo.CF_IsAwning
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsImpact Then
                        oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsImpact = False
                    End If
                    bIsCFMet = oWinInfo.CF_IsImpact
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bIsCFMet = oWinInfo.CF_IsLooseSash
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_KVWPocketReplacement Then
                        oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Reached when either form of block 1 held.
            If (bIsCFMet) Then


                ' Looks up the "WindquestAWNInsDeduct-Impact" table for the containing unit,
                ' rounding by width, in dimension set A.
                dOut = DimensionalLookup(PriceModContainer.ContainingUnit, Nothing, DimensionSets.Set_A, False, RoundFirst.Width, "WindquestAWNInsDeduct-Impact", 0)
                dOut2 = dOut
                ' Adds the lookup onto the current Base Price. For example, with Base Price 500
                ' and a lookup of 35, dOut becomes 535 and dOut2 stays 35.
                dOut += PriceModContainer.GetPriceModValue("Base Price")
                PriceModContainer.SetPriceModValue("Base Price", dOut)
                ' Records the new total, the window index, the "+" operator, this block's constant
                ' and the bare lookup amount.
                Me.AddPricingHistory("Base Price", dOut, iCurrentWindowIterator, , , , "+", 87518, dOut2, False)

            End If
            ' Block 2 (87519) has a single form: series 32, not "Oversized", insulated glass with
            ' a visible glass question, awning, and none of loose frame-or-sash, loose glass or
            ' KVW pocket replacement.
            bIsCFMet = (oWinInfo.iSeriesID = 32) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bIsCFMet Then
                bIsCFMet = (oWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWinInfo.Q23_Glass_Glass))
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsAwning Then
                    oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsAwning = False
                End If
                bIsCFMet = oWinInfo.CF_IsAwning
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Negated here, unlike the positive loose-frame and loose-sash tests in the "+"
                ' blocks, so this deduct block applies only when the unit is not loose
                ' frame-or-sash.
                bIsCFMet = Not oWinInfo.CF_IsLooseFrameOrSash
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_KVWPocketReplacement Then
                    oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
            End If
            ' Reached only when every test in block 2 held.
            If (bIsCFMet) Then


                dOut = DimensionalLookup(PriceModContainer.ContainingUnit, Nothing, DimensionSets.Set_A, False, RoundFirst.Width, "LatitudeAWNInsDeduct", 0)
                dOut2 = dOut
                ' Sets the deduct outright rather than adding to it. A lookup of 20 makes the
                ' deduct 20 whatever it held before, which is why block 8 can later overwrite this
                ' value for the same window.
                PriceModContainer.SetPriceModValue("Insulated Glass Deduct", dOut)
                ' The "=" operator marks a replacement, and the logged value and amount are the
                ' same number.
                Me.AddPricingHistory("Insulated Glass Deduct", dOut, iCurrentWindowIterator, , , , "=", 87519, dOut2, False)

            End If
            ' Block 3 (87520) is the series 32 counterpart of block 1, without the impact test.
            ' First form: awning, loose frame, and not a KVW pocket replacement.
            bIsCFMet = (oWinInfo.iSeriesID = 32) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsAwning Then
                    oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsAwning = False
                End If
                bIsCFMet = oWinInfo.CF_IsAwning
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bIsCFMet = oWinInfo.CF_IsLooseFrame
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_KVWPocketReplacement Then
                    oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
            End If
            ' Fallback form of block 3, entered only when the first form failed: series 32, not
            ' oversized, insulated and visible glass, awning, loose sash, and not a KVW pocket
            ' replacement.
            If Not bIsCFMet Then

                bIsCFMet = (oWinInfo.iSeriesID = 32) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bIsCFMet Then
                    bIsCFMet = (oWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWinInfo.Q23_Glass_Glass))
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsAwning Then
                        oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsAwning = False
                    End If
                    bIsCFMet = oWinInfo.CF_IsAwning
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bIsCFMet = oWinInfo.CF_IsLooseSash
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_KVWPocketReplacement Then
                        oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Reached when either form of block 3 held.
            If (bIsCFMet) Then


                dOut = DimensionalLookup(PriceModContainer.ContainingUnit, Nothing, DimensionSets.Set_A, False, RoundFirst.Width, "LatitudeAWNInsDeduct", 0)
                dOut2 = dOut
                ' Uses the same "LatitudeAWNInsDeduct" table as block 2 but adds it onto Base
                ' Price. A series 32 awning window can therefore receive both the deduct and this
                ' addition.
                dOut += PriceModContainer.GetPriceModValue("Base Price")
                PriceModContainer.SetPriceModValue("Base Price", dOut)
                Me.AddPricingHistory("Base Price", dOut, iCurrentWindowIterator, , , , "+", 87520, dOut2, False)

            End If
            ' Block 4 (87521): series 37 with the performance answer "Non-Impact" and its question
            ' visible, then not oversized, insulated and visible glass, awning, and none of loose
            ' frame-or-sash, loose glass or KVW pocket replacement. The performance answer gates
            ' this block, while block 1 relied on the cached impact condition.
            bIsCFMet = (oWinInfo.iSeriesID = 37) AndAlso (oWinInfo.QV26_Performance_PerformanceAnswer = "Non-Impact") AndAlso (IsVisible(oWinInfo.Q26_Performance_Performance))
            If bIsCFMet Then
                bIsCFMet = (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            End If
            If bIsCFMet Then
                bIsCFMet = (oWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWinInfo.Q23_Glass_Glass))
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsAwning Then
                    oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsAwning = False
                End If
                bIsCFMet = oWinInfo.CF_IsAwning
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsLooseFrameOrSash
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_KVWPocketReplacement Then
                    oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
            End If
            ' Reached only when every test in block 4 held.
            If (bIsCFMet) Then


                dOut = DimensionalLookup(PriceModContainer.ContainingUnit, Nothing, DimensionSets.Set_A, False, RoundFirst.Width, "WindquestAWNInsDeduct-NonImpact", 0)
                dOut2 = dOut
                ' Overwrites the deduct with the non-impact Windquest awning value, using the same
                ' "=" replacement as block 2.
                PriceModContainer.SetPriceModValue("Insulated Glass Deduct", dOut)
                Me.AddPricingHistory("Insulated Glass Deduct", dOut, iCurrentWindowIterator, , , , "=", 87521, dOut2, False)

            End If
            ' Block 5 (87522) is the non-impact counterpart of block 1. First form: series 37,
            ' Non-Impact and visible, not oversized, awning, loose frame, and not a KVW pocket
            ' replacement.
            bIsCFMet = (oWinInfo.iSeriesID = 37) AndAlso (oWinInfo.QV26_Performance_PerformanceAnswer = "Non-Impact") AndAlso (IsVisible(oWinInfo.Q26_Performance_Performance))
            If bIsCFMet Then
                bIsCFMet = (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsAwning Then
                    oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsAwning = False
                End If
                bIsCFMet = oWinInfo.CF_IsAwning
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bIsCFMet = oWinInfo.CF_IsLooseFrame
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_KVWPocketReplacement Then
                    oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
            End If
            ' Fallback form of block 5: the same series and performance gate, then insulated and
            ' visible glass, awning, loose sash, and not a KVW pocket replacement.
            If Not bIsCFMet Then

                bIsCFMet = (oWinInfo.iSeriesID = 37) AndAlso (oWinInfo.QV26_Performance_PerformanceAnswer = "Non-Impact") AndAlso (IsVisible(oWinInfo.Q26_Performance_Performance))
                If bIsCFMet Then
                    bIsCFMet = (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                End If
                If bIsCFMet Then
                    bIsCFMet = (oWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWinInfo.Q23_Glass_Glass))
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsAwning Then
                        oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsAwning = False
                    End If
                    bIsCFMet = oWinInfo.CF_IsAwning
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bIsCFMet = oWinInfo.CF_IsLooseSash
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_KVWPocketReplacement Then
                        oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Reached when either form of block 5 held.
            If (bIsCFMet) Then


                dOut = DimensionalLookup(PriceModContainer.ContainingUnit, Nothing, DimensionSets.Set_A, False, RoundFirst.Width, "WindquestAWNInsDeduct-NonImpact", 0)
                dOut2 = dOut
                ' Adds onto whatever Base Price earlier "+" blocks left. With Base Price 535 after
                ' block 1 and a lookup of 15, the result is 550, although blocks 1 and 5 need
                ' opposite performance states in practice.
                dOut += PriceModContainer.GetPriceModValue("Base Price")
                PriceModContainer.SetPriceModValue("Base Price", dOut)
                Me.AddPricingHistory("Base Price", dOut, iCurrentWindowIterator, , , , "+", 87522, dOut2, False)

            End If
            ' Block 6 (87523): series 37, not oversized, insulated and visible glass,
            ' casement-awning-picture, impact, and none of loose frame-or-sash, loose glass or KVW
            ' pocket replacement.
            bIsCFMet = (oWinInfo.iSeriesID = 37) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bIsCFMet Then
                bIsCFMet = (oWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWinInfo.Q23_Glass_Glass))
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bIsCFMet = oWinInfo.CF_IsCasementAwningPicture
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsImpact Then
                    oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsImpact = False
                End If
                bIsCFMet = oWinInfo.CF_IsImpact
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsLooseFrameOrSash
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_KVWPocketReplacement Then
                    oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
            End If
            ' Reached only when every test in block 6 held.
            If (bIsCFMet) Then


                ' Uses the impact casement/awning picture table. Block 10 below requires the
                ' impact condition to be False, so it never also matches a window this block
                ' matched.
                dOut = DimensionalLookup(PriceModContainer.ContainingUnit, Nothing, DimensionSets.Set_A, False, RoundFirst.Width, "WindquestCS-AWPictureInsDeduct-Impact", 0)
                dOut2 = dOut
                PriceModContainer.SetPriceModValue("Insulated Glass Deduct", dOut)
                Me.AddPricingHistory("Insulated Glass Deduct", dOut, iCurrentWindowIterator, , , , "=", 87523, dOut2, False)

            End If
            ' Block 7 (87524), first form: series 37, not oversized, casement-awning-picture,
            ' impact, loose frame, and not a KVW pocket replacement.
            bIsCFMet = (oWinInfo.iSeriesID = 37) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bIsCFMet = oWinInfo.CF_IsCasementAwningPicture
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsImpact Then
                    oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsImpact = False
                End If
                bIsCFMet = oWinInfo.CF_IsImpact
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bIsCFMet = oWinInfo.CF_IsLooseFrame
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_KVWPocketReplacement Then
                    oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
            End If
            ' Fallback form of block 7, entered only when the first form failed.
            If Not bIsCFMet Then

                bIsCFMet = (oWinInfo.iSeriesID = 37) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bIsCFMet Then
                    ' Requires a "No Glass" answer with the glass question visible, and drops the
                    ' loose-frame test. A unit without glass can therefore receive this Base Price
                    ' addition without being loose frame.
                    bIsCFMet = (oWinInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oWinInfo.Q23_Glass_Glass))
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                        oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementAwningPicture = False
                    End If
                    bIsCFMet = oWinInfo.CF_IsCasementAwningPicture
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsImpact Then
                        oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsImpact = False
                    End If
                    bIsCFMet = oWinInfo.CF_IsImpact
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_KVWPocketReplacement Then
                        oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Reached when either form of block 7 held.
            If (bIsCFMet) Then


                dOut = DimensionalLookup(PriceModContainer.ContainingUnit, Nothing, DimensionSets.Set_A, False, RoundFirst.Width, "WindquestCS-AWPictureInsDeduct-Impact", 0)
                dOut2 = dOut
                dOut += PriceModContainer.GetPriceModValue("Base Price")
                PriceModContainer.SetPriceModValue("Base Price", dOut)
                Me.AddPricingHistory("Base Price", dOut, iCurrentWindowIterator, , , , "+", 87524, dOut2, False)

            End If
            ' Block 8 (87525) also checks the product type is a unit built on a window base,
            ' besides series 32 and size. Then come insulated and visible glass, and none of
            ' geometric, loose frame-or-sash, loose glass, special radius or KVW pocket
            ' replacement.
            bIsCFMet = (oWinInfo.iPType = ProductTypes.Unit) AndAlso (oWinInfo.iBasePType = ProductTypes.Window) AndAlso (oWinInfo.iSeriesID = 32) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bIsCFMet Then
                bIsCFMet = (oWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWinInfo.Q23_Glass_Glass))
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsGeometric Then
                    oWinInfo.CF_IsGeometric = CustomCondition("IsGeometric", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsGeometric = False
                End If
                ' Geometric shapes are excluded; the cached result is shared with block 9, which
                ' runs next.
                bIsCFMet = Not oWinInfo.CF_IsGeometric
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsLooseFrameOrSash
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsSpecialRadius
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_KVWPocketReplacement Then
                    oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
            End If
            ' Reached only when every test in block 8 held.
            If (bIsCFMet) Then


                dOut = DimensionalLookup(PriceModContainer.ContainingUnit, Nothing, DimensionSets.Set_A, False, RoundFirst.Width, "LatitudeCS-AWPictureInsDeduct", 0)
                dOut2 = dOut
                ' Does not require awning, so for a series 32 insulated awning window that also
                ' passes block 2, this "=" runs later and its value replaces block 2's deduct.
                PriceModContainer.SetPriceModValue("Insulated Glass Deduct", dOut)
                Me.AddPricingHistory("Insulated Glass Deduct", dOut, iCurrentWindowIterator, , , , "=", 87525, dOut2, False)

            End If
            ' Block 9 (87526), first form: Unit on a Window base, series 32, not oversized, not
            ' geometric, loose frame, not special radius, and not a KVW pocket replacement.
            bIsCFMet = (oWinInfo.iPType = ProductTypes.Unit) AndAlso (oWinInfo.iBasePType = ProductTypes.Window) AndAlso (oWinInfo.iSeriesID = 32) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsGeometric Then
                    oWinInfo.CF_IsGeometric = CustomCondition("IsGeometric", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsGeometric = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsGeometric
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' A positive test, unlike the negated loose frame-or-sash test in block 8, so this
                ' addition targets loose-frame units.
                bIsCFMet = oWinInfo.CF_IsLooseFrame
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsSpecialRadius
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_KVWPocketReplacement Then
                    oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
            End If
            ' Fallback form of block 9, entered only when the first form failed.
            If Not bIsCFMet Then

                bIsCFMet = (oWinInfo.iPType = ProductTypes.Unit) AndAlso (oWinInfo.iBasePType = ProductTypes.Window) AndAlso (oWinInfo.iSeriesID = 32) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bIsCFMet Then
                    ' Mirrors the "No Glass" fallback of block 7 for series 32, keeping the
                    ' geometric and special-radius exclusions.
                    bIsCFMet = (oWinInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oWinInfo.Q23_Glass_Glass))
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsGeometric Then
                        oWinInfo.CF_IsGeometric = CustomCondition("IsGeometric", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsGeometric = False
                    End If
                    bIsCFMet = Not oWinInfo.CF_IsGeometric
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCFMet = Not oWinInfo.CF_IsSpecialRadius
                End If
                If bIsCFMet Then
                    If oWinInfo.CFNotSet_KVWPocketReplacement Then
                        oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                        oWinInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Reached when either form of block 9 held.
            If (bIsCFMet) Then


                dOut = DimensionalLookup(PriceModContainer.ContainingUnit, Nothing, DimensionSets.Set_A, False, RoundFirst.Width, "LatitudeCS-AWPictureInsDeduct", 0)
                dOut2 = dOut
                dOut += PriceModContainer.GetPriceModValue("Base Price")
                PriceModContainer.SetPriceModValue("Base Price", dOut)
                Me.AddPricingHistory("Base Price", dOut, iCurrentWindowIterator, , , , "+", 87526, dOut2, False)

            End If
            ' Block 10 (87527): series 37, not oversized, insulated and visible glass,
            ' casement-awning-picture, not impact, and none of loose frame-or-sash, loose glass or
            ' KVW pocket replacement.
            bIsCFMet = (oWinInfo.iSeriesID = 37) AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bIsCFMet Then
                bIsCFMet = (oWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWinInfo.Q23_Glass_Glass))
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bIsCFMet = oWinInfo.CF_IsCasementAwningPicture
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsImpact Then
                    oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsImpact = False
                End If
                ' Negating the cached impact result splits casement/awning picture windows between
                ' block 6 (impact) and this block (non-impact).
                bIsCFMet = Not oWinInfo.CF_IsImpact
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsLooseFrameOrSash
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bIsCFMet = Not oWinInfo.CF_IsLooseGlass
            End If
            If bIsCFMet Then
                If oWinInfo.CFNotSet_KVWPocketReplacement Then
                    oWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(PriceModContainer, m_iPriceBookID))
                    oWinInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bIsCFMet = Not oWinInfo.CF_KVWPocketReplacement
            End If
            ' Reached only when every test in block 10 held.
            If (bIsCFMet) Then


                ' This lookup rounds by height, while every other lookup here rounds by width. The
                ' result therefore depends on the unit's height dimension.
                dOut = DimensionalLookup(PriceModContainer.ContainingUnit, Nothing, DimensionSets.Set_A, False, RoundFirst.Height, "WindquestCS-AWPictureInsDeduct-NonImpact", 0)
                dOut2 = dOut
                PriceModContainer.SetPriceModValue("Insulated Glass Deduct", dOut)
                ' Last write to the deduct for this window. Block 4 can also match a series 37
                ' non-impact awning window, and if both match, this value is the one left in the
                ' container.
                Me.AddPricingHistory("Insulated Glass Deduct", dOut, iCurrentWindowIterator, , , , "=", 87527, dOut2, False)

            End If


        Next
    End Sub
#End If
#End Region

End Class
