' Adds casement-related price modifiers to each window's price-mod container, one window at a
' time. For window i it pairs the container at m_lUnitPriceMods index i with lWinInfos(i) and runs
' five rule blocks in a fixed order. Each block that holds reads and writes named values through
' GetPriceModValue and SetPriceModValue and records the change with AddPricingHistory. The
' conditions mix plain window fields with named custom conditions from CustomCondition, cached on
' the window info through paired CF_ and CFNotSet_ fields. The first rule adds to "Non-Standard
' Size"; the other four build "Casement Unit Multiplier" by setting it, adding to it and then
' multiplying it, so the order of the blocks decides the final value.
Imports System
Imports System.Math
Imports System.Linq
Imports ZALDETIA.DataTypes.Enumerated
Imports ZALDETIA.Interface.ParadigmPlus.VectorIns
Imports WeltaRia.VectorInsconstants
Imports WeltaRia.VectorInsEnums
Imports WeltaRia.VectorInsStructs
Imports ZALDETIA.Interface.ParadigmPlus.ApplicationBasis
Imports ZALDETIA.Interface.ParadigmPlus.ProfileBasis

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Expects m_lUnitPriceMods, lWinInfos and lGaInfos to hold at least iWindowCount entries each,
    ''' with one index naming the same window in all three, and lWsInfos to hold at least
    ''' iWindowsetCount entries. A window count of zero skips the loop and changes nothing. The
    ''' method returns nothing; its results are the values written into each container and the
    ''' history entries added.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB7_S68(ByVal iWindowCount As Integer, _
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

        ' Every rule below stores here the operand it read before combining: the custom value, the
        ' lookup result or the price-mod value read first. That value, not the target's earlier
        ' content, is what AddPricingHistory receives as its before value.
        Dim fValBef As Single 'the value prior to the application of a price modifier entry
        ' Replaced at the top of each iteration and passed into every CustomCondition and
        ' CustomValue call, so custom code sees the container of the window being priced.
        Dim pm As NonCS_Pricing.PriceModContainer = Nothing
        ' Cache writes to the CF_ and CFNotSet_ fields go to this variable, which stays the same
        ' for the whole iteration, so later rules for the same window reuse answers that earlier
        ' rules fetched.
        Dim win As WindowInfo_PB7
        Dim ws As WindowSetInfo_PB7 = Nothing
        Dim grille As GrilleAppInfo_PB7
        ' Set just before each LookupPricingAttr call from the window's answers; the second
        ' criterion is always passed empty in this method.
        Dim szCriteria1 As String
        Dim szCriteria2 As String
        Dim szLookup As String
        ' Holds the running result of the current rule's condition. A rule seeds it from a plain
        ' field test, then ANDs in one custom condition per step, and each If Not block starts an
        ' alternative branch, so a rule is an OR of AND chains. Because a false step skips every
        ' later step of that chain, custom conditions are only called when they can still change
        ' the outcome.
        Dim bInvokeCS As Boolean
        For i As Integer = 0 To iWindowCount - 1
            ' The same index i selects the container, the window info and the grille info, so the
            ' three lists must stay in the same window order.
            pm = m_lUnitPriceMods.Item(i)

            win = lWinInfos(i)
            grille = lGaInfos(i)

            For u As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(u).windowSet.Windows.Contains(win.oWindow) Then
                    ws = lWsInfos(u)
                    Exit For
                End If
            Next

            'scripts
            bInvokeCS = win.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bInvokeCS Then
                ' Lazy cache pattern used throughout: while the NotSet flag is still True, the
                ' custom condition is called once, its result stored and the flag cleared. Later
                ' checks read the stored value without calling again. Clearing the flag is what
                ' prevents repeated calls.
                If win.CFNotSet_IsInswingCasement Then
                    win.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsInswingCasement = False
                End If
                ' When this is False, IsCustomSizeUnit is not evaluated on this branch and may be
                ' fetched later only if another branch reaches it.
                bInvokeCS = win.CF_IsInswingCasement
            End If
            If bInvokeCS Then
                If win.CFNotSet_IsCustomSizeUnit Then
                    win.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsCustomSizeUnit = False
                End If
                bInvokeCS = win.CF_IsCustomSizeUnit
            End If
            ' Second branch, tried only when the first failed. It repeats the size-answer test; an
            ' IsCustomSizeUnit result cached by the first branch is reused here without another
            ' call.
            If Not (bInvokeCS) Then
                bInvokeCS = win.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bInvokeCS Then
                    If win.CFNotSet_IsInswingFrenchCasement Then
                        win.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bInvokeCS = win.CF_IsInswingFrenchCasement
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsCustomSizeUnit Then
                        win.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bInvokeCS = win.CF_IsCustomSizeUnit
                End If
            End If
            If bInvokeCS Then
                ' Adds the custom charge to whatever "Non-Standard Size" already holds. For
                ' example, a custom value of 75 with an existing 0 stores 75, and the history gets
                ' "+" with 75 as its before value.
                Dim fValue As Single = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(pm, m_iPriceBookID))
                'product formulas
                fValBef = fValue
                fValue = fValue + pm.GetPriceModValue("Non-Standard Size")
                pm.SetPriceModValue("Non-Standard Size", fValue)
                Call AddPricingHistory("Non-Standard Size", fValue, i, -1, -1, -1, "+", 85892, fValBef, False)
            End If

            ' Second rule: series 28 and either an inswing or inswing French casement that is not
            ' a special radius and has IsInswgCSpricedAsCS, or a non-AllStat inswing or inswing
            ' French casement that is not a special radius and is oversized. Every branch starts
            ' with the series test, so a window of any other series fails all four branches
            ' without any custom call.
            bInvokeCS = (win.iSeriesID = 28)
            If bInvokeCS Then
                If win.CFNotSet_IsInswingCasement Then
                    win.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsInswingCasement = False
                End If
                bInvokeCS = win.CF_IsInswingCasement
            End If
            If bInvokeCS Then
                If win.CFNotSet_IsSpecialRadius Then
                    win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsSpecialRadius = False
                End If
                bInvokeCS = Not (win.CF_IsSpecialRadius)
            End If
            If bInvokeCS Then
                If win.CFNotSet_IsInswgCSpricedAsCS Then
                    win.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsInswgCSpricedAsCS = False
                End If
                bInvokeCS = win.CF_IsInswgCSpricedAsCS
            End If
            ' Same chain as the first branch with IsInswingFrenchCasement in place of
            ' IsInswingCasement; any special-radius and priced-as-CS results cached above are
            ' reused.
            If Not (bInvokeCS) Then
                bInvokeCS = (win.iSeriesID = 28)
                If bInvokeCS Then
                    If win.CFNotSet_IsInswingFrenchCasement Then
                        win.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bInvokeCS = win.CF_IsInswingFrenchCasement
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsSpecialRadius Then
                        win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsSpecialRadius = False
                    End If
                    bInvokeCS = Not (win.CF_IsSpecialRadius)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsInswgCSpricedAsCS Then
                        win.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswgCSpricedAsCS = False
                    End If
                    bInvokeCS = win.CF_IsInswgCSpricedAsCS
                End If
            End If
            ' Third branch swaps the priced-as-CS test for "not AllStat" first and IsOversized
            ' last, so an oversized inswing casement qualifies even when IsInswgCSpricedAsCS is
            ' False.
            If Not (bInvokeCS) Then
                bInvokeCS = (win.iSeriesID = 28)
                If bInvokeCS Then
                    If win.CFNotSet_IsAllStat Then
                        win.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsAllStat = False
                    End If
                    bInvokeCS = Not (win.CF_IsAllStat)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsInswingCasement Then
                        win.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswingCasement = False
                    End If
                    bInvokeCS = win.CF_IsInswingCasement
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsSpecialRadius Then
                        win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsSpecialRadius = False
                    End If
                    bInvokeCS = Not (win.CF_IsSpecialRadius)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsOversized Then
                        win.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsOversized = False
                    End If
                    bInvokeCS = win.CF_IsOversized
                End If
            End If
            ' Fourth branch is the French-casement form of the third.
            If Not (bInvokeCS) Then
                bInvokeCS = (win.iSeriesID = 28)
                If bInvokeCS Then
                    If win.CFNotSet_IsAllStat Then
                        win.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsAllStat = False
                    End If
                    bInvokeCS = Not (win.CF_IsAllStat)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsInswingFrenchCasement Then
                        win.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bInvokeCS = win.CF_IsInswingFrenchCasement
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsSpecialRadius Then
                        win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsSpecialRadius = False
                    End If
                    bInvokeCS = Not (win.CF_IsSpecialRadius)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsOversized Then
                        win.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsOversized = False
                    End If
                    bInvokeCS = win.CF_IsOversized
                End If
            End If
            If bInvokeCS Then
                ' Overwrites "Casement Unit Multiplier" with "Base Price" and discards any earlier
                ' content. The next three rules add to or multiply this value, so this block must
                ' stay ahead of them; the history entry uses "=".
                Dim fValue As Single = pm.GetPriceModValue("Base Price")
                'product formulas
                fValBef = fValue
                pm.SetPriceModValue("Casement Unit Multiplier", fValue)
                Call AddPricingHistory("Casement Unit Multiplier", fValue, i, -1, -1, -1, "=", 85893, fValBef, False)
            End If

            ' Third rule keeps only the two priced-as-CS branches of the second rule, so an
            ' oversized window that matched the second rule through an oversized branch gets no
            ' addition here.
            bInvokeCS = (win.iSeriesID = 28)
            If bInvokeCS Then
                If win.CFNotSet_IsInswingCasement Then
                    win.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsInswingCasement = False
                End If
                bInvokeCS = win.CF_IsInswingCasement
            End If
            If bInvokeCS Then
                If win.CFNotSet_IsSpecialRadius Then
                    win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsSpecialRadius = False
                End If
                bInvokeCS = Not (win.CF_IsSpecialRadius)
            End If
            If bInvokeCS Then
                If win.CFNotSet_IsInswgCSpricedAsCS Then
                    win.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsInswgCSpricedAsCS = False
                End If
                bInvokeCS = win.CF_IsInswgCSpricedAsCS
            End If
            If Not (bInvokeCS) Then
                bInvokeCS = (win.iSeriesID = 28)
                If bInvokeCS Then
                    If win.CFNotSet_IsInswingFrenchCasement Then
                        win.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bInvokeCS = win.CF_IsInswingFrenchCasement
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsSpecialRadius Then
                        win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsSpecialRadius = False
                    End If
                    bInvokeCS = Not (win.CF_IsSpecialRadius)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsInswgCSpricedAsCS Then
                        win.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswgCSpricedAsCS = False
                    End If
                    bInvokeCS = win.CF_IsInswgCSpricedAsCS
                End If
            End If
            If bInvokeCS Then
                ' Adds the current "Non-Standard Size", including anything the first rule added in
                ' this same iteration, to the multiplier. For example, a base price of 500 and a
                ' non-standard size of 40 give 540. The before value logged is 40.
                Dim fValue As Single = pm.GetPriceModValue("Non-Standard Size")
                'product formulas
                fValBef = fValue
                fValue = fValue + pm.GetPriceModValue("Casement Unit Multiplier")
                pm.SetPriceModValue("Casement Unit Multiplier", fValue)
                Call AddPricingHistory("Casement Unit Multiplier", fValue, i, -1, -1, -1, "+", 85894, fValBef, False)
            End If

            ' Fourth rule applies only to inswing casements, with no French-casement branch. It
            ' needs series 28, a frame width other than 16, 20, 24, 30 or 36, the screen answer
            ' "Screen" and a visible screen question. A width of 32 passes, while 30 fails before
            ' any custom condition runs. AndAlso stops at the first False term, so IsVisible is
            ' called only when the earlier terms hold.
            bInvokeCS = ((win.iSeriesID = 28) AndAlso (win.DV19_FrameWidthValue <> 36) AndAlso (win.DV19_FrameWidthValue <> 30) AndAlso (win.DV19_FrameWidthValue <> 24) AndAlso (win.DV19_FrameWidthValue <> 20) AndAlso (win.DV19_FrameWidthValue <> 16) AndAlso (win.QV67_HardwareAccessories_ScreenAnswer = "Screen") AndAlso IsVisible(win.Q67_HardwareAccessories_Screen))
            If bInvokeCS Then
                If win.CFNotSet_IsInswingCasement Then
                    win.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsInswingCasement = False
                End If
                bInvokeCS = win.CF_IsInswingCasement
            End If
            If bInvokeCS Then
                If win.CFNotSet_IsSpecialRadius Then
                    win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsSpecialRadius = False
                End If
                bInvokeCS = Not (win.CF_IsSpecialRadius)
            End If
            If bInvokeCS Then
                If win.CFNotSet_IsInswgCSpricedAsCS Then
                    win.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsInswgCSpricedAsCS = False
                End If
                bInvokeCS = win.CF_IsInswgCSpricedAsCS
            End If
            If bInvokeCS Then
                ' The unit type answer is the only criterion for this lookup.
                szCriteria1 = win.QV39_Unit_UnitTypeAnswer
                szCriteria2 = String.Empty
                szLookup = "Non-Std Screen - Window 2017."
                ' The lookup result becomes the amount added. For example, 25 added to a
                ' multiplier of 540 stores 565, and 25 is logged as the before value.
                Dim fValue As Single = DataAccess.LookupPricingAttr(szLookup, "0", szCriteria1, szCriteria2, m_iPriceBookID)

                fValBef = fValue
                fValue = fValue + pm.GetPriceModValue("Casement Unit Multiplier")
                pm.SetPriceModValue("Casement Unit Multiplier", fValue)
                Call AddPricingHistory("Casement Unit Multiplier", fValue, i, -1, -1, -1, "+", 85895, fValBef, False)
            End If

            ' Fifth rule has exactly the four branches of the second rule, so any window whose
            ' multiplier was seeded from the base price also reaches the multiplication below, if
            ' its cached conditions are unchanged.
            bInvokeCS = (win.iSeriesID = 28)
            If bInvokeCS Then
                If win.CFNotSet_IsInswingCasement Then
                    win.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsInswingCasement = False
                End If
                bInvokeCS = win.CF_IsInswingCasement
            End If
            If bInvokeCS Then
                If win.CFNotSet_IsSpecialRadius Then
                    win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsSpecialRadius = False
                End If
                bInvokeCS = Not (win.CF_IsSpecialRadius)
            End If
            If bInvokeCS Then
                If win.CFNotSet_IsInswgCSpricedAsCS Then
                    win.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    win.CFNotSet_IsInswgCSpricedAsCS = False
                End If
                bInvokeCS = win.CF_IsInswgCSpricedAsCS
            End If
            If Not (bInvokeCS) Then
                bInvokeCS = (win.iSeriesID = 28)
                If bInvokeCS Then
                    If win.CFNotSet_IsInswingFrenchCasement Then
                        win.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bInvokeCS = win.CF_IsInswingFrenchCasement
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsSpecialRadius Then
                        win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsSpecialRadius = False
                    End If
                    bInvokeCS = Not (win.CF_IsSpecialRadius)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsInswgCSpricedAsCS Then
                        win.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswgCSpricedAsCS = False
                    End If
                    bInvokeCS = win.CF_IsInswgCSpricedAsCS
                End If
            End If
            If Not (bInvokeCS) Then
                bInvokeCS = (win.iSeriesID = 28)
                If bInvokeCS Then
                    If win.CFNotSet_IsAllStat Then
                        win.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsAllStat = False
                    End If
                    bInvokeCS = Not (win.CF_IsAllStat)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsInswingCasement Then
                        win.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswingCasement = False
                    End If
                    bInvokeCS = win.CF_IsInswingCasement
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsSpecialRadius Then
                        win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsSpecialRadius = False
                    End If
                    bInvokeCS = Not (win.CF_IsSpecialRadius)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsOversized Then
                        win.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsOversized = False
                    End If
                    bInvokeCS = win.CF_IsOversized
                End If
            End If
            If Not (bInvokeCS) Then
                bInvokeCS = (win.iSeriesID = 28)
                If bInvokeCS Then
                    If win.CFNotSet_IsAllStat Then
                        win.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsAllStat = False
                    End If
                    bInvokeCS = Not (win.CF_IsAllStat)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsInswingFrenchCasement Then
                        win.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bInvokeCS = win.CF_IsInswingFrenchCasement
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsSpecialRadius Then
                        win.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsSpecialRadius = False
                    End If
                    bInvokeCS = Not (win.CF_IsSpecialRadius)
                End If
                If bInvokeCS Then
                    If win.CFNotSet_IsOversized Then
                        win.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        win.CFNotSet_IsOversized = False
                    End If
                    bInvokeCS = win.CF_IsOversized
                End If
            End If
            If bInvokeCS Then
                ' This lookup is keyed by the pricing lookup answer rather than the unit type
                ' answer used by the fourth rule.
                szCriteria1 = win.QV16_Unit_PricingLookupAnswer
                szCriteria2 = String.Empty
                szLookup = "Inswing CS Oversized Multiplier 2017"
                Dim fValue As Single = DataAccess.LookupPricingAttr(szLookup, "0", szCriteria1, szCriteria2, m_iPriceBookID)

                fValBef = fValue
                ' Multiplies the factor from the lookup into the value built by the earlier rules.
                ' For example, 565 × 1.1 gives 621.5. An oversized window that skipped the third
                ' and fourth rules gets 500 × 1.1 = 550. The stored value is the product after
                ' Round with 1 and RoundingDirections.Up.
                fValue = fValue * pm.GetPriceModValue("Casement Unit Multiplier")
                fValue = Round(fValue, 1, RoundingDirections.Up)
                pm.SetPriceModValue("Casement Unit Multiplier", fValue)
                ' The history records "x" with the looked-up factor as its before value, not the
                ' multiplier it scaled.
                Call AddPricingHistory("Casement Unit Multiplier", fValue, i, -1, -1, -1, "x", 85896, fValBef, False)
            End If
        Next

    End Sub

End Class
