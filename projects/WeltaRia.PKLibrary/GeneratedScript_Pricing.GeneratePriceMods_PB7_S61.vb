' Decides, window by window, whether a non-standard size charge applies and, when it does, records
' it. For each window index the method tries up to ten rule blocks in a fixed order. Each block
' combines the window's custom sizing code, its sash split answer, the visibility of its sash
' split item and its nominal size answer with a chain of named custom conditions. The first block
' that passes in full stops all later testing for that window. Condition results are cached on the
' WindowInfo_PB7 object through paired CF_ and CFNotSet_ members, so a condition fetched in one
' block is reused by later blocks. A passing window gets a value from CustomValue, which is stored
' in its price mod container and written to the pricing history.
Imports WeltaRia.PKLibrary.LookupStorageLibrary

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Indexes m_lUnitPriceMods, lWinInfos and lGaInfos directly from 0 to iWindowCount - 1, and
    ''' lWsInfos from 0 to iWindowsetCount - 1. Each of these arrays must hold at least that many
    ''' entries, or an IndexOutOfRangeException stops pricing partway through, after earlier windows
    ''' may already have been charged. With iWindowCount at zero the loop body never runs and
    ''' nothing changes. Side effects are the cached condition members on each WindowInfo_PB7, the
    ''' containers in m_lUnitPriceMods and the pricing history.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S61(ByVal iWindowCount As Integer, _
                                          ByVal iMullCount As Integer, _
                                          ByVal iWindowsetCount As Integer, _
                                          ByVal oWrap As AVSAWrapping, _
                                          ByVal wrapProps As WrapInfo_PB7, _
                                          ByVal lWsInfos() As WindowSetInfo_PB7, _
                                          ByVal lMullInfos() As MullInfo_PB7, _
                                          ByVal lWinInfos() As WindowInfo_PB7, _
                                          ByVal lGaInfos() As GrilleAppInfo_PB7, _
                                          ByVal lGlassInfos()() As GlassInfo_PB7, _
                                          ByVal lSlabInfos()() As SlabInfo_PB7, _
                                          ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        Dim iCount1 As Integer
        Dim iCount2 As Integer
        ' This starts as Nothing and is not reset at the top of each window. After the search
        ' below it holds the last match found, either for this window or for an earlier one.
        Dim oWindowSetInfo As WindowSetInfo_PB7 = Nothing
        Dim oWindowInfo As WindowInfo_PB7
        Dim oGrilleAppInfo As GrilleAppInfo_PB7
        ' Holds the charge CustomValue returns for the current window. It is read only inside the
        ' final If, so a value left over from a previous window is never reused by a window that
        ' fails every rule.
        Dim dPriceMod As Single
        Dim dPriceModQty As Single
        ' Carries the verdict for the current window. The first rule block assigns it outright, so
        ' no verdict leaks across iterations. Every later block starts only while it is False and
        ' then narrows it through its condition chain. A True value after the last block therefore
        ' means exactly one block passed in full, and that is what triggers the charge.
        Dim bCustomExpFormulas As Boolean

        ' The price mod container paired with the current window. It is both the target of the
        ' charge and the context passed to every CustomCondition and CustomValue call for that
        ' window.
        Dim oPriceModContainer As PriceModContainer

        ' One pass per window. Each pass is independent except for state kept on the
        ' WindowInfo_PB7 objects and on oWindowSetInfo.
        For iCount1 = 0 To iWindowCount - 1
            ' The container at the same index as the window. Entry i of m_lUnitPriceMods,
            ' lWinInfos and lGaInfos must describe the same window, or conditions and charges end
            ' up on the wrong unit.
            oPriceModContainer = m_lUnitPriceMods(iCount1)
            oWindowInfo = lWinInfos(iCount1)
            oGrilleAppInfo = lGaInfos(iCount1)

            ' Linear search for the window set that holds this window. Exit For keeps the
            ' lowest-index match, so a window listed in several sets is matched to the first. When
            ' no set contains it, nothing is assigned.
            For iCount2 = 0 To iWindowsetCount - 1
                If lWsInfos(iCount2).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(iCount2)
                    Exit For
                End If
            Next

            ' Rule block 1, the base test with custom sizing 3 and an "Even" sash split. In VB,
            ' Not binds more loosely than =, so the last term means the nominal size answer is not
            ' "Oversized". AndAlso short-circuits, so IsVisible is called only when the sizing and
            ' split answer already match. A Nothing answer compares equal to an empty string,
            ' which makes = "Even" False here.
            bCustomExpFormulas = (oWindowInfo.iCustomSizing = 3 AndAlso _
                                      oWindowInfo.DV75_SashSplitAnswer = "Even" AndAlso _
                                      Me.IsVisible(oWindowInfo.D75_SashSplit) AndAlso _
                                      Not oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized")

            ' Each link of a chain has the same shape. If the CFNotSet_ flag is still set, the
            ' condition is fetched and the flag cleared, and then the cached CF_ value is folded
            ' into the verdict. Once a link leaves the verdict False, every later link in the
            ' block is skipped, so its condition is never fetched on this path.
            If bCustomExpFormulas Then
                ' Within this method, a condition is fetched from CustomCondition at most once per
                ' window, provided its flag starts True. Clearing the flag straight after storing
                ' the result keeps later blocks from calling it again. Clearing it before the call
                ' would leave a stale CF_ value if CustomCondition threw.
                If oWindowInfo.CFNotSet_IsDoubleHung Then
                    oWindowInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsDoubleHung = False
                End If
                ' IsDoubleHung must be True for block 1 to continue. If it is False, block 1 fails
                ' and IsLooseSash and the others stay unfetched for now.
                bCustomExpFormulas = oWindowInfo.CF_IsDoubleHung
            End If
            If bCustomExpFormulas Then
                ' IsLooseSash is the second required-True link. Blocks 1 to 3 and blocks 9 and 10
                ' use it, and a value cached here is read by those later blocks without another
                ' call.
                If oWindowInfo.CFNotSet_IsLooseSash Then
                    oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseSash = False
                End If
                bCustomExpFormulas = oWindowInfo.CF_IsLooseSash
            End If
            If bCustomExpFormulas Then
                If oWindowInfo.CFNotSet_IsMagnum Then
                    oWindowInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsMagnum = False
                End If
                ' This link is negated. Block 1 continues only when CF_IsMagnum is False. The same
                ' negation of IsMagnum appears in every block of this method.
                bCustomExpFormulas = Not (oWindowInfo.CF_IsMagnum)
            End If
            If bCustomExpFormulas Then
                If oWindowInfo.CFNotSet_IsOWClassic Then
                    oWindowInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsOWClassic = False
                End If
                ' IsOWClassic must be False, as in every block of this method.
                bCustomExpFormulas = Not (oWindowInfo.CF_IsOWClassic)
            End If
            If bCustomExpFormulas Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                ' IsVinyl must be False, and it is the last link in every block. Reaching it with
                ' a True verdict means block 1 passes and all later blocks are skipped.
                bCustomExpFormulas = Not (oWindowInfo.CF_IsVinyl)
            End If

            ' Rule block 2 repeats block 1's chain but requires custom sizing 4. Because
            ' iCustomSizing holds a single value, at most one of blocks 1 to 3 can pass its base
            ' test. Their chains therefore never run twice for the same window, and the cache
            ' matters mainly between these blocks and blocks 4 onward.
            If Not bCustomExpFormulas Then
                bCustomExpFormulas = (oWindowInfo.iCustomSizing = 4 AndAlso _
                                      oWindowInfo.DV75_SashSplitAnswer = "Even" AndAlso _
                                      Me.IsVisible(oWindowInfo.D75_SashSplit) AndAlso _
                                      Not oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized")

                If bCustomExpFormulas Then
                    ' If block 1's base test failed, this is usually the first fetch of
                    ' IsDoubleHung for the window. The exception is a CF_ value that was already
                    ' cached before this method ran.
                    If oWindowInfo.CFNotSet_IsDoubleHung Then
                        oWindowInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHung = False
                    End If
                    bCustomExpFormulas = oWindowInfo.CF_IsDoubleHung
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCustomExpFormulas = oWindowInfo.CF_IsLooseSash
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsMagnum Then
                        oWindowInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsMagnum = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsMagnum)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsOWClassic Then
                        oWindowInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsOWClassic)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsVinyl)
                End If
            End If
            ' Rule block 3 has the same chain again, with custom sizing 2. Taken together, blocks
            ' 1 to 3 accept sizing 2, 3 or 4 with an "Even" visible split and a size other than
            ' "Oversized". They also need IsDoubleHung and IsLooseSash True, and IsMagnum,
            ' IsOWClassic and IsVinyl False.
            If Not bCustomExpFormulas Then
                bCustomExpFormulas = (oWindowInfo.iCustomSizing = 2 AndAlso _
                                      oWindowInfo.DV75_SashSplitAnswer = "Even" AndAlso _
                                      Me.IsVisible(oWindowInfo.D75_SashSplit) AndAlso _
                                      Not oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized")

                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsDoubleHung Then
                        oWindowInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHung = False
                    End If
                    bCustomExpFormulas = oWindowInfo.CF_IsDoubleHung
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCustomExpFormulas = oWindowInfo.CF_IsLooseSash
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsMagnum Then
                        oWindowInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsMagnum = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsMagnum)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsOWClassic Then
                        oWindowInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsOWClassic)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsVinyl)
                End If
            End If

            ' Rule block 4 shares block 1's base test (sizing 3, "Even") but uses a different
            ' chain. A window reaches it only when block 1's base test failed or block 1's chain
            ' failed. In the second case IsDoubleHung, and possibly IsLooseSash, IsMagnum and
            ' IsOWClassic, are already cached from block 1, while IsLooseGlass is fetched here for
            ' the first time.
            If Not bCustomExpFormulas Then
                bCustomExpFormulas = (oWindowInfo.iCustomSizing = 3 AndAlso _
                                      oWindowInfo.DV75_SashSplitAnswer = "Even" AndAlso _
                                      Me.IsVisible(oWindowInfo.D75_SashSplit) AndAlso _
                                      Not oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized")

                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    ' Negated link. Block 4 continues only when CF_IsLooseGlass is False.
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseGlass)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseGrille Then
                        oWindowInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGrille = False
                    End If
                    ' IsLooseGrille must be False. Blocks 4 to 8 share this link, so its cached
                    ' value is reused across them.
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseGrille)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseJambliner Then
                        oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    ' IsLooseJambliner must be False. This is the third of the negated links that
                    ' blocks 4 to 8 use and blocks 1 to 3 do not.
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseJambliner)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsMagnum Then
                        oWindowInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsMagnum = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsMagnum)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsOWClassic Then
                        oWindowInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsOWClassic)
                End If
                ' IsSashKit is the one required-True link in blocks 4 to 8. It sits after the
                ' Magnum and OWClassic checks, so a window that fails those checks never has
                ' IsSashKit fetched in this block.
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsSashKit Then
                        oWindowInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSashKit = False
                    End If
                    ' Unlike the links before it, this one is not negated. Block 4 continues only
                    ' when CF_IsSashKit is True.
                    bCustomExpFormulas = oWindowInfo.CF_IsSashKit
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsVinyl)
                End If

            End If

            ' Rule block 5 uses block 4's chain with sizing 4. Take a window with sizing 4, answer
            ' "Even", the split visible and a non-oversized size. Block 1 fails its base test, and
            ' block 2 passes its base test but IsDoubleHung is False. Block 3 and block 4 fail
            ' their base tests on sizing. Here, with LooseGlass, LooseGrille, LooseJambliner,
            ' Magnum and OWClassic all False, SashKit True and Vinyl False, the block passes.
            ' IsMagnum is fetched for the first time in this block, because block 2 stopped early.
            If Not bCustomExpFormulas Then
                bCustomExpFormulas = (oWindowInfo.iCustomSizing = 4 AndAlso _
                                      oWindowInfo.DV75_SashSplitAnswer = "Even" AndAlso _
                                      Me.IsVisible(oWindowInfo.D75_SashSplit) AndAlso _
                                      Not oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized")

                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    ' Negated link. Because block 4's base test failed for any window with sizing
                    ' 4, this is normally the first fetch of IsLooseGlass on this path.
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseGlass)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseGrille Then
                        oWindowInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseGrille)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseJambliner Then
                        oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseJambliner)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsMagnum Then
                        oWindowInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsMagnum = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsMagnum)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsOWClassic Then
                        oWindowInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsOWClassic)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsSashKit Then
                        oWindowInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSashKit = False
                    End If
                    bCustomExpFormulas = oWindowInfo.CF_IsSashKit
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsVinyl)
                End If

            End If

            ' Rule block 6 uses the same chain as blocks 4 and 5, with sizing 2. As in blocks 1 to
            ' 3, only one of blocks 4 to 6 can pass its base test for a given window.
            If Not bCustomExpFormulas Then
                bCustomExpFormulas = (oWindowInfo.iCustomSizing = 2 AndAlso _
                                      oWindowInfo.DV75_SashSplitAnswer = "Even" AndAlso _
                                     Me.IsVisible(oWindowInfo.D75_SashSplit) AndAlso _
                                     Not oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized")

                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    ' Negated link, the same as in blocks 4 and 5. The cached value is reused
                    ' whenever an earlier block already fetched it.
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseGlass)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseGrille Then
                        oWindowInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseGrille)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseJambliner Then
                        oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseJambliner)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsMagnum Then
                        oWindowInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsMagnum = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsMagnum)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsOWClassic Then
                        oWindowInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsOWClassic)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsSashKit Then
                        oWindowInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSashKit = False
                    End If
                    bCustomExpFormulas = oWindowInfo.CF_IsSashKit
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsVinyl)
                End If

            End If

            ' Rule block 7 switches to a split answer that is not "Even", with sizing 4. A Nothing
            ' answer counts as an empty string, so it satisfies <> "Even". The sash split item
            ' must still be visible and the size must not be "Oversized".
            If Not bCustomExpFormulas Then
                bCustomExpFormulas = (oWindowInfo.iCustomSizing = 4 AndAlso _
                                      oWindowInfo.DV75_SashSplitAnswer <> "Even" AndAlso _
                                     Me.IsVisible(oWindowInfo.D75_SashSplit) AndAlso _
                                     Not oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized")

                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    ' From this block on, the Even blocks cannot have passed their base tests,
                    ' because the split answer differs. The loose-part conditions are therefore
                    ' normally fetched here for the first time, unless block 2 or 5 fetched them
                    ' for this window.
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseGlass)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseGrille Then
                        oWindowInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseGrille)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseJambliner Then
                        oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseJambliner)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsMagnum Then
                        oWindowInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsMagnum = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsMagnum)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsOWClassic Then
                        oWindowInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsOWClassic)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsSashKit Then
                        oWindowInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSashKit = False
                    End If
                    ' Required True, the same as IsSashKit in blocks 4 to 6.
                    bCustomExpFormulas = oWindowInfo.CF_IsSashKit
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsVinyl)
                End If
            End If

            ' Rule block 8 has the same chain as block 7, with sizing 2 and a split answer that is
            ' not "Even".
            If Not bCustomExpFormulas Then
                bCustomExpFormulas = (oWindowInfo.iCustomSizing = 2 AndAlso _
                                      oWindowInfo.DV75_SashSplitAnswer <> "Even" AndAlso _
                                      Me.IsVisible(oWindowInfo.D75_SashSplit) AndAlso _
                                      Not oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized")

                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseGlass)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseGrille Then
                        oWindowInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseGrille)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseJambliner Then
                        oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsLooseJambliner)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsMagnum Then
                        oWindowInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsMagnum = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsMagnum)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsOWClassic Then
                        oWindowInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsOWClassic)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsSashKit Then
                        oWindowInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSashKit = False
                    End If
                    ' Required-True IsSashKit link for sizing 2 with a split answer that is not
                    ' "Even".
                    bCustomExpFormulas = oWindowInfo.CF_IsSashKit
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsVinyl)
                End If

            End If

            ' Rule block 9 has the same base test as block 8. If this base test passes, block 8's
            ' base test also passed and its chain failed, so IsMagnum and possibly IsOWClassic and
            ' IsVinyl may already be cached. This block swaps block 8's chain for IsLooseSash
            ' True, IsMagnum and IsOWClassic False, IsPocketWindow True and IsVinyl False.
            If Not bCustomExpFormulas Then
                bCustomExpFormulas = (oWindowInfo.iCustomSizing = 2 AndAlso _
                                      oWindowInfo.DV75_SashSplitAnswer <> "Even" AndAlso _
                                      Me.IsVisible(oWindowInfo.D75_SashSplit) AndAlso _
                                      Not oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized")

                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    ' Required True. For a window with a split answer that is not "Even", this can
                    ' be the first fetch of IsLooseSash, because the Even blocks never reached
                    ' their chains.
                    bCustomExpFormulas = oWindowInfo.CF_IsLooseSash
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsMagnum Then
                        oWindowInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsMagnum = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsMagnum)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsOWClassic Then
                        oWindowInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsOWClassic)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsPocketWindow Then
                        oWindowInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsPocketWindow = False
                    End If
                    ' IsPocketWindow is required True and is read only in blocks 9 and 10. It is
                    ' skipped whenever IsLooseSash, IsMagnum or IsOWClassic has already failed the
                    ' block.
                    bCustomExpFormulas = oWindowInfo.CF_IsPocketWindow
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsVinyl)
                End If

            End If

            ' Rule block 10 pairs with block 9 for sizing 4. A window reaches it only after block
            ' 7, which has the same base test, has already failed its chain. The Magnum, OWClassic
            ' and Vinyl values cached there are reused.
            If Not bCustomExpFormulas Then
                bCustomExpFormulas = (oWindowInfo.iCustomSizing = 4 AndAlso _
                                      oWindowInfo.DV75_SashSplitAnswer <> "Even" AndAlso _
                                      Me.IsVisible(oWindowInfo.D75_SashSplit) AndAlso _
                                      Not oWindowInfo.QV17_Unit_NominalSizeAnswer = "Oversized")

                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    ' Required True. Blocks 1 to 3 are skipped for a split answer that is not
                    ' "Even", so IsLooseSash is first fetched either here or in block 9 if that
                    ' block's base test matched.
                    bCustomExpFormulas = oWindowInfo.CF_IsLooseSash
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsMagnum Then
                        oWindowInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsMagnum = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsMagnum)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsOWClassic Then
                        oWindowInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOWClassic = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsOWClassic)
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsPocketWindow Then
                        oWindowInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsPocketWindow = False
                    End If
                    ' Required True. After this link, only the shared IsVinyl False check remains.
                    bCustomExpFormulas = oWindowInfo.CF_IsPocketWindow
                End If
                If bCustomExpFormulas Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCustomExpFormulas = Not (oWindowInfo.CF_IsVinyl)
                End If

            End If

            'Table Entry try condition
            If bCustomExpFormulas Then

                ' Reached only when some block passed. The charge comes from CustomValue under the
                ' name "ReturnNonStandardSizeCharge", with the same container and price book ID as
                ' the conditions, so it is computed for this window in the current price book.
                dPriceMod = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(oPriceModContainer, m_iPriceBookID))
                ' The quantity passed to the history is the charge itself, so both history amounts
                ' match.
                dPriceModQty = dPriceMod

                ' Stores the charge on this window's container under "Non-Standard Size". A window
                ' that fails every block is never touched here, so whatever value its container
                ' already holds under that label stays as it was.
                oPriceModContainer.SetPriceModValue("Non-Standard Size", dPriceMod)

                ' Logs the same label and amount, together with the window index, so each history
                ' entry lines up with the value just stored. The remaining literal arguments are
                ' the same for every window.
                AddPricingHistory("Non-Standard Size", dPriceMod, iCount1, -1, -1, -1, "=", 85901, dPriceModQty, False)
            End If

        Next


    End Sub


End Class
