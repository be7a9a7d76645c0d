' Decides for each window whether to apply the "Non-Standard Size" surcharge and, when it applies,
' writes the charge to that window's price-mod container and to the pricing history. The decision
' is a first-match OR over ten AND-chains. Each chain tests the custom sizing code (2, 3 or 4),
' whether the sash split answer is "Even", that the sash split question is visible and that the
' nominal size is not "Oversized", then a fixed list of named custom conditions. Those conditions
' are computed through CustomCondition at most once per window and cached on the window info, so
' later chains reuse earlier answers. The amount comes from CustomValue.
Option Strict Off
Option Explicit On

Imports WeltaRia.PKLibrary.ExceptionHelper
Imports WeltaRia.AVSAWrapping
Imports WeltaRia.PKLibrary.SQL
Imports WeltaRia.PKLibrary.Generic


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Works on windows 0 to iWindowCount - 1, using index i1 to pair m_lUnitPriceMods, lWinInfos
    ''' and lGaInfos. Each of those must hold at least iWindowCount entries and lWsInfos at least
    ''' iWindowsetCount, or indexing throws. With an iWindowCount of zero the method does nothing.
    ''' It returns no value: its results are the price-mod values and history rows it adds, plus the
    ''' condition results it stores on oWinInfo.
    ''' </summary>
    <WeltaRia.JitInPKCaching()>
    Private Sub GeneratePriceMods_PB8_S61(ByVal iWindowCount As Integer, _
            ByVal iMullCount As Integer, _
            ByVal iWindowsetCount As Integer, _
            ByVal oWrap As WeltaRia.AVSAWrapping, _
            ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB8, _
            ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB8, _
            ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB8, _
            ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB8, _
            ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB8, _
            ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB8, _
             ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB8, _
            ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Charge returned by CustomValue for the current window; it is assigned and read only
        ' inside the final If bEval block.
        Dim dPriceModValue As Single
        ' Copy of the charge handed to AddPricingHistory as a separate argument next to
        ' dPriceModValue; both hold the same number when the history row is written.
        Dim d_IUV As Single
        Dim oGaInfo As GrilleAppInfo_PB8
        ' Running result of the current chain. Any failed test sets it False, and every later If
        ' bEval step in that chain is then skipped. Once a chain ends True, each remaining chain
        ' is guarded by If Not bEval and skipped, so the first matching chain decides.
        Dim bEval As Boolean
        ' Price-mod container for window i1. Besides receiving the surcharge, it is wrapped into
        ' every CustomCondition and CustomValue parameter together with m_iPriceBookID, so the
        ' custom code is asked about this window in this price book.
        Dim lPriceMod As NonCS_Pricing.PriceModContainer
        ' Window info whose CF_ fields hold cached condition results and whose CFNotSet_ fields
        ' mark which of them are still uncomputed; all chains for one window read and write this
        ' same variable.
        Dim oWinInfo As WindowInfo_PB8
        Dim oWindowSet As WindowSetInfo_PB8 = Nothing

        ' Each pass decides one window on its own: bEval is reassigned, not combined, at the first
        ' chain, so the previous window's result does not leak into this window's decision.
        For i1 As Integer = 0 To iWindowCount - 1
            ' Index i1 picks the same window across m_lUnitPriceMods, lWinInfos and lGaInfos, so
            ' the three arrays must list windows in the same order.
            lPriceMod = m_lUnitPriceMods(i1)
            oWinInfo = lWinInfos(i1)
            oGaInfo = lGaInfos(i1)
            ' Scans window sets in order and keeps the first whose Windows collection contains
            ' this window's oWindow; Exit For leaves the scan at that first match.
            For i2 As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(i2).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWindowSet = lWsInfos(i2)
                    Exit For
                End If
            Next
            'C-id Non-Standard Size|Windows in this project which are specified NON-STANDARD in size will have a surcharge.
            bEval = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
            ' A nominal size answer of exactly "Oversized" fails this chain; every chain repeats
            ' this test, so such a window never receives the surcharge from this method.
            bEval = bEval AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bEval Then
                ' Lazy, cached evaluation: CFNotSet_IsDoubleHung True means the condition has not
                ' been computed for this window, so CustomCondition runs once, the result goes
                ' into CF_IsDoubleHung and the flag is cleared. Later chains that test
                ' IsDoubleHung read the stored answer instead of calling the custom code again, so
                ' every chain sees the same value.
                If oWinInfo.CFNotSet_IsDoubleHung Then
                    oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleHung = False
                End If
                ' This first chain needs a double-hung unit; a False result ends the chain here,
                ' and IsLooseSash, IsMagnum, IsOWClassic and IsVinyl are then not evaluated by it.
                bEval = oWinInfo.CF_IsDoubleHung
            End If
            If bEval Then
                ' Loose sash uses its own flag pair, so computing IsDoubleHung above never marks
                ' this condition as set.
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                ' Loose sash must be True as well; the three tests that follow are exclusions
                ' instead.
                bEval = oWinInfo.CF_IsLooseSash
            End If
            If bEval Then
                If oWinInfo.CFNotSet_IsMagnum Then
                    oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsMagnum = False
                End If
                ' Negated test: a Magnum unit fails the chain, while a cached False here keeps it
                ' alive.
                bEval = Not oWinInfo.CF_IsMagnum
            End If
            If bEval Then
                If oWinInfo.CFNotSet_IsOWClassic Then
                    oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOWClassic = False
                End If
                bEval = Not oWinInfo.CF_IsOWClassic
            End If
            If bEval Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' Last exclusion of the chain: with IsVinyl False, bEval stays True, every
                ' remaining chain is skipped and control reaches the charge at the end of the loop
                ' body.
                bEval = Not oWinInfo.CF_IsVinyl
            End If
            ' Second chain repeats the first with sizing code 4. Worked trace: a window with
            ' iCustomSizing 4 failed the first chain at its opening comparison before any custom
            ' condition ran, so here IsDoubleHung and the rest are computed fresh. A window with
            ' code 3 that failed the first chain fails this opening comparison too and triggers no
            ' custom calls.
            If Not bEval Then
                ' AndAlso short-circuits, so IsVisible on D75_SashSplit is only called once the
                ' sizing code and the "Even" answer both match.
                bEval = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bEval = bEval AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bEval Then
                    If oWinInfo.CFNotSet_IsDoubleHung Then
                        oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleHung = False
                    End If
                    ' Reads the cached double-hung answer when the first chain already computed
                    ' it.
                    bEval = oWinInfo.CF_IsDoubleHung
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bEval = oWinInfo.CF_IsLooseSash
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsMagnum Then
                        oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMagnum = False
                    End If
                    bEval = Not oWinInfo.CF_IsMagnum
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsOWClassic Then
                        oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOWClassic = False
                    End If
                    bEval = Not oWinInfo.CF_IsOWClassic
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bEval = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Third double-hung chain, for sizing code 2; together the first three chains accept
            ' codes 3, 4 and 2 with an "Even" split and the same condition list.
            If Not bEval Then
                bEval = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bEval = bEval AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bEval Then
                    If oWinInfo.CFNotSet_IsDoubleHung Then
                        oWinInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleHung = False
                    End If
                    bEval = oWinInfo.CF_IsDoubleHung
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bEval = oWinInfo.CF_IsLooseSash
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsMagnum Then
                        oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMagnum = False
                    End If
                    bEval = Not oWinInfo.CF_IsMagnum
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsOWClassic Then
                        oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOWClassic = False
                    End If
                    bEval = Not oWinInfo.CF_IsOWClassic
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bEval = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Fourth chain starts a second condition group, for sizing code 3 with an "Even"
            ' split. Loose glass, loose grille, loose jambliner, Magnum and OWClassic must all be
            ' False, sash kit True and vinyl False. IsMagnum and IsOWClassic may already be cached
            ' from the first chain, while the loose-part and sash-kit conditions are first
            ' computed here.
            If Not bEval Then
                bEval = oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bEval = bEval AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bEval Then
                    ' Same compute-once pattern, now for IsLooseGlass; each condition has its own
                    ' flag, so computing one never marks another as set.
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseGlass
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseGrille Then
                        oWinInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseGrille
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseJambliner Then
                        oWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseJambliner
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsMagnum Then
                        oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMagnum = False
                    End If
                    bEval = Not oWinInfo.CF_IsMagnum
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsOWClassic Then
                        oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOWClassic = False
                    End If
                    bEval = Not oWinInfo.CF_IsOWClassic
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsSashKit Then
                        oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSashKit = False
                    End If
                    ' IsSashKit is the only positive test in this group; every other condition
                    ' here must be False.
                    bEval = oWinInfo.CF_IsSashKit
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bEval = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Fifth chain: same sash-kit group as the fourth, for sizing code 4.
            If Not bEval Then
                bEval = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bEval = bEval AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseGlass
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseGrille Then
                        oWinInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseGrille
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseJambliner Then
                        oWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseJambliner
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsMagnum Then
                        oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMagnum = False
                    End If
                    bEval = Not oWinInfo.CF_IsMagnum
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsOWClassic Then
                        oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOWClassic = False
                    End If
                    bEval = Not oWinInfo.CF_IsOWClassic
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsSashKit Then
                        oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSashKit = False
                    End If
                    bEval = oWinInfo.CF_IsSashKit
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bEval = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Sixth chain: same sash-kit group, for sizing code 2. Every chain after this one
            ' requires a split answer other than "Even".
            If Not bEval Then
                bEval = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bEval = bEval AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseGlass
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseGrille Then
                        oWinInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseGrille
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseJambliner Then
                        oWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseJambliner
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsMagnum Then
                        oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMagnum = False
                    End If
                    bEval = Not oWinInfo.CF_IsMagnum
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsOWClassic Then
                        oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOWClassic = False
                    End If
                    bEval = Not oWinInfo.CF_IsOWClassic
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsSashKit Then
                        oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSashKit = False
                    End If
                    bEval = oWinInfo.CF_IsSashKit
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bEval = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Seventh chain flips the split test to <> "Even": any answer besides exactly "Even"
            ' passes, but the sash split question must still be visible. Among the non-Even chains
            ' only sizing codes 4 and 2 appear, so a window with code 3 and a non-Even split gets
            ' no charge from this method.
            If Not bEval Then
                bEval = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bEval = bEval AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                ' For a window with code 4 and a non-Even split, every earlier chain failed at its
                ' opening comparison, so each custom condition in this chain is computed for the
                ' first time here.
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseGlass
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseGrille Then
                        oWinInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseGrille
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseJambliner Then
                        oWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseJambliner
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsMagnum Then
                        oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMagnum = False
                    End If
                    bEval = Not oWinInfo.CF_IsMagnum
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsOWClassic Then
                        oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOWClassic = False
                    End If
                    bEval = Not oWinInfo.CF_IsOWClassic
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsSashKit Then
                        oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSashKit = False
                    End If
                    ' As in the other sash-kit chains, a False here stops the chain before IsVinyl
                    ' is evaluated.
                    bEval = oWinInfo.CF_IsSashKit
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bEval = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Eighth chain: sash-kit group for sizing code 2 with a non-Even split. Such a window
            ' also fails every earlier opening comparison, so this chain is where its conditions
            ' are first computed.
            If Not bEval Then
                bEval = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bEval = bEval AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseGlass
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseGrille Then
                        oWinInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseGrille
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseJambliner Then
                        oWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bEval = Not oWinInfo.CF_IsLooseJambliner
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsMagnum Then
                        oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMagnum = False
                    End If
                    bEval = Not oWinInfo.CF_IsMagnum
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsOWClassic Then
                        oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOWClassic = False
                    End If
                    bEval = Not oWinInfo.CF_IsOWClassic
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsSashKit Then
                        oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSashKit = False
                    End If
                    bEval = oWinInfo.CF_IsSashKit
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bEval = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Ninth chain, a third condition group, for sizing code 2 with a non-Even split. Loose
            ' sash and pocket window must be True, while Magnum, OWClassic and vinyl must be
            ' False; there is no double-hung test. It reuses whatever results the eighth chain
            ' cached.
            If Not bEval Then
                bEval = oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bEval = bEval AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bEval = oWinInfo.CF_IsLooseSash
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsMagnum Then
                        oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMagnum = False
                    End If
                    bEval = Not oWinInfo.CF_IsMagnum
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsOWClassic Then
                        oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOWClassic = False
                    End If
                    bEval = Not oWinInfo.CF_IsOWClassic
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsPocketWindow Then
                        oWinInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsPocketWindow = False
                    End If
                    ' Worked trace for code 2, non-Even and visible: the eighth chain finds the
                    ' three loose parts, Magnum and OWClassic False, then IsSashKit False, and
                    ' stops before IsVinyl. This chain computes IsLooseSash (say True), reads
                    ' Magnum and OWClassic from cache, computes IsPocketWindow (say True), then
                    ' IsVinyl; with IsVinyl False the window is charged.
                    bEval = oWinInfo.CF_IsPocketWindow
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bEval = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Tenth and last chain: pocket-window group for sizing code 4 with a non-Even split.
            ' If it fails too, bEval stays False and the window gets no surcharge.
            If Not bEval Then
                bEval = oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bEval = bEval AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bEval Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bEval = oWinInfo.CF_IsLooseSash
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsMagnum Then
                        oWinInfo.CF_IsMagnum = CustomCondition("IsMagnum", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsMagnum = False
                    End If
                    bEval = Not oWinInfo.CF_IsMagnum
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsOWClassic Then
                        oWinInfo.CF_IsOWClassic = CustomCondition("IsOWClassic", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOWClassic = False
                    End If
                    bEval = Not oWinInfo.CF_IsOWClassic
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsPocketWindow Then
                        oWinInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsPocketWindow = False
                    End If
                    bEval = oWinInfo.CF_IsPocketWindow
                End If
                If bEval Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(lPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bEval = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' bEval is True here only when some chain passed every one of its tests; a window
            ' matching none skips the charge, and this method leaves its price mod unchanged.
            If bEval Then
                ' The amount is not fixed here: it comes from the custom value
                ' "ReturnNonStandardSizeCharge", given the same price-mod and price-book context
                ' as the conditions.
                dPriceModValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(lPriceMod, m_iPriceBookID))
                d_IUV = dPriceModValue
                ' Stores the charge under "Non-Standard Size" on this window's container only;
                ' other windows' containers are not touched.
                lPriceMod.SetPriceModValue("Non-Standard Size", dPriceModValue)
                ' Logs the same name and value for window i1. The three blank positional slots
                ' take AddPricingHistory's optional defaults, and "=", 88096, d_IUV and False are
                ' passed through as they stand.
                AddPricingHistory("Non-Standard Size", dPriceModValue, i1, , , , "=", 88096, d_IUV, False)
            End If
        Next

    End Sub


End Class
