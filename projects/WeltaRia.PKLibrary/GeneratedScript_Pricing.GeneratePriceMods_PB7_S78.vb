' Applies a fixed, ordered set of pricing-modifier rules to every unit in a configuration. It
' writes deductions and adds into each unit's PriceModContainer and into the containers of the
' unit's panel and glass sub-units. For each unit index, parallel arrays from the caller supply
' the info objects. Each rule is a short-circuiting chain of tests on question answers, question
' visibility and series ID, followed by CustomCondition results that are computed lazily and
' cached. Only when the whole chain holds is an amount fetched, either from a named pricing table
' or from a CustomValue routine, then stored and passed to AddPricingHistory with an "=" (replace)
' or "+" (accumulate) tag. Because the rules run in order inside the unit loop, a later "=" rule
' on the same modifier name overwrites an earlier one, and "+" rules build on whatever earlier
' rules left.
Imports WeltaRia.Data
Imports WeltaRia.VBGlobalDataTypes
Imports WeltaRia.CommonGeneratedScriptGlobals
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
#Region "Internal Calls (Auto-Generated PB:7 Pricing Mods)"
    ''' <summary>
    ''' Runs the rules for units 0 to iWindowCount - 1. m_lUnitPriceMods, lWinInfos and lGaInfos
    ''' must each hold at least that many entries. lSlabInfos(m) and lGlassInfos(m) must line up
    ''' index for index with the Panels and Glasses sub-unit lists of the m-th container, because
    ''' the k-th and j-th entries are paired with the k-th and j-th containers. The info objects are
    ''' mutated: their CF_ fields are filled and their CFNotSet_ flags cleared. As a result, a later
    ''' call with the same objects reuses those condition results instead of calling CustomCondition
    ''' again.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S78(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, _
        ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, _
        ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' A scratch amount reused by every rule, not only the screen rule. It holds the looked-up
        ' or computed value and, in "+" rules, the new running total of the modifier.
        Dim dScreen As Single
        ' Holds only the current rule's own contribution. It is captured before any accumulation
        ' and is what AddPricingHistory receives as the rule amount, separate from the stored
        ' value.
        Dim dPriceModTotal As Single
        ' The answer text used as the lookup key for LookupPricingAttr. It is reassigned by each
        ' table rule from a different question: nominal size, pricing lookup or hinging.
        Dim strAnswer As String
        ' Always String.Empty in this method and passed through to LookupPricingAttr unchanged.
        Dim strExtra As String
        ' The pricing table name for the current lookup. Each table rule sets a fixed literal just
        ' before its lookup.
        Dim strTableName As String

        ' Shared loop counter: it runs over window sets in the search below, and as a plain index
        ' nowhere else.
        Dim i As Integer
        ' Index into the Glasses sub-unit list of the current unit and into lGlassInfos(m).
        Dim j As Integer
        ' Index into the Panels sub-unit list of the current unit and into lSlabInfos(m).
        Dim k As Integer
        ' The running verdict of the current rule. Each rule begins by assigning a fresh test, so
        ' one rule's outcome never leaks into the next. The exception is the "If Not bRtnValue"
        ' alternatives, which act on a failed first alternative of the same rule.
        Dim bRtnValue As Boolean

        ' Declared outside the unit loop and never reset inside it. If no window set contains a
        ' unit's window, it keeps the set found for the previous unit, or Nothing for the first
        ' unit.
        Dim wsInfo As WindowSetInfo_PB7 = Nothing

        Dim m As Integer
        ' One pass per unit. Every rule below reads the m-th entries of the parallel arrays and
        ' writes into the m-th price mod container.
        For m = 0 To iWindowCount - 1 ' Main Unit Loop
            ' CType throws InvalidCastException if the list element is not a PriceModContainer.
            Dim pmWin As PriceModContainer = CType(m_lUnitPriceMods(m), PriceModContainer)
            Dim infoWin As WindowInfo_PB7 = lWinInfos(m)
            Dim infoGa As GrilleAppInfo_PB7 = lGaInfos(m)
            ' Linear search over the window sets. Exit For makes the first set whose Windows
            ' collection contains this unit's window the one kept.
            For i = 0 To iWindowsetCount - 1
                If lWsInfos(i).WindowSet.Windows.Contains(infoWin.oWindow) Then
                    wsInfo = lWsInfos(i)
                    Exit For
                End If
            Next

            ' Screen rule. It needs series ID 32, hinging answer "FF" and a visible hinging
            ' question. AndAlso short-circuits, so IsVisible is only called when the first two
            ' tests hold.
            bRtnValue = (infoWin.iSeriesID = 32 AndAlso infoWin.QV20_Unit_HingingAnswer = "FF" AndAlso IsVisible(infoWin.Q20_Unit_Hinging))
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsSlidingDoor Then
                    ' Lazy cache: CustomCondition runs at most once per info object. The CFNotSet_
                    ' flag means "not yet computed", and clearing it right after storing the
                    ' result makes every later rule here read CF_IsSlidingDoor instead of calling
                    ' again. The same pattern repeats for every condition below.
                    infoWin.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsSlidingDoor = False
                End If
                ' Once the cache is filled, the rule's verdict is the cached value, whether it
                ' came from this call or an earlier one.
                bRtnValue = infoWin.CF_IsSlidingDoor
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsSubUnitIncludedFrame Then
                    ' Evaluated against the unit-level container pmWin. The result is cached on
                    ' infoWin, and several later unit rules reuse it.
                    infoWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bRtnValue = infoWin.CF_IsSubUnitIncludedFrame
            End If
            If bRtnValue Then
                ' The screen table is keyed by the nominal size answer, not by the hinging answer
                ' that selected the rule.
                strAnswer = infoWin.QV17_Unit_NominalSizeAnswer
                strExtra = String.Empty
                strTableName = "Screen - Vinyl Latitude Sliding Patio (2wd) 2014"
                ' The cast to VSAPKLibrary throws InvalidCastException unless this instance is
                ' one. The lookup passes the fixed key "0" together with the answer, the empty
                ' extra text and the current price book ID.
                dScreen = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strTableName, "0", strAnswer, strExtra, m_iPriceBookID)
                ' Negating turns the table's amount into a deduction. For example, a table value
                ' of 35 stores a Screen modifier of -35.
                dScreen = dScreen * -1
                dPriceModTotal = dScreen
                ' SetPriceModValue replaces any earlier Screen value, which matches the "=" tag
                ' passed to the history below.
                pmWin.SetPriceModValue("Screen", dScreen)
                ' -1 and SubUnitTypes.NONE mark this as a unit-level entry. The integer argument
                ' is distinct for each rule in this method, and the last numeric argument is this
                ' rule's own amount.
                AddPricingHistory("Screen", dScreen, m, -1, SubUnitTypes.NONE, -1, "=", 85174, dPriceModTotal, False)
            End If
            ' Slab loop over the Panels sub-units. With zero panels, Count - 1 is -1 and the body
            ' never runs.
            For k = 0 To pmWin.lSubUnits(SubUnitTypes.Panels).Count - 1 'Slab Loop
                Dim pmSlab As PriceModContainer = CType(pmWin.lSubUnits(SubUnitTypes.Panels).Item(k), PriceModContainer)
                ' The jagged array must have a row for unit m and an entry for each panel index k,
                ' or an IndexOutOfRangeException is thrown.
                Dim infoSlab As SlabInfo_PB7 = lSlabInfos(m)(k)

                ' First alternative of the slab stationary-add rule: the slab's series ID must not
                ' be 39, its hinging answer must be "S", and its hinging question must be visible.
                bRtnValue = (infoSlab.iSeriesID <> 39 AndAlso infoSlab.QV89_Unit_HingingAnswer = "S" AndAlso (IsVisible(infoSlab.Q89_Unit_Hinging)))
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoSlab.CFNotSet_IsCompleteUnit Then
                        ' Slab conditions are evaluated against pmSlab and cached on infoSlab.
                        ' They are kept apart from the unit-level caches on infoWin, even for
                        ' conditions with the same name.
                        infoSlab.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pmSlab, m_iPriceBookID))
                        infoSlab.CFNotSet_IsCompleteUnit = False
                    End If
                    bRtnValue = infoSlab.CF_IsCompleteUnit
                End If
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoSlab.CFNotSet_IsExteriorDoor Then
                        infoSlab.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmSlab, m_iPriceBookID))
                        infoSlab.CFNotSet_IsExteriorDoor = False
                    End If
                    bRtnValue = infoSlab.CF_IsExteriorDoor
                End If
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoSlab.CFNotSet_IsRemodSize Then
                        infoSlab.CF_IsRemodSize = CustomCondition("IsRemodSize", New CustomPricingConditionParam(pmSlab, m_iPriceBookID))
                        infoSlab.CFNotSet_IsRemodSize = False
                    End If
                    ' Inverted test: the rule continues only when the slab is not remodel-sized.
                    bRtnValue = Not infoSlab.CF_IsRemodSize
                End If
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoSlab.CFNotSet_IsVinyl Then
                        infoSlab.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmSlab, m_iPriceBookID))
                        infoSlab.CFNotSet_IsVinyl = False
                    End If
                    ' Inverted test as well: the first alternative fails for vinyl slabs.
                    bRtnValue = Not infoSlab.CF_IsVinyl
                End If
                ' Second alternative, tried only when the first failed. A single answer cannot
                ' equal both "S" and "SS", so this branch can only pass for "SS". For an "SS"
                ' slab, the first alternative fails at its first test without evaluating any
                ' condition, and this branch then evaluates them. When the first alternative
                ' failed partway, the conditions it already computed come back from the cache.
                If Not bRtnValue Then
                    ' Identical to the first alternative except for the hinging answer "SS", so
                    ' the rule effectively accepts either answer.
                    bRtnValue = (infoSlab.iSeriesID <> 39 AndAlso infoSlab.QV89_Unit_HingingAnswer = "SS" AndAlso (IsVisible(infoSlab.Q89_Unit_Hinging)))
                    If bRtnValue Then
                        'SET Local Var for Conditions
                        If infoSlab.CFNotSet_IsCompleteUnit Then
                            infoSlab.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pmSlab, m_iPriceBookID))
                            infoSlab.CFNotSet_IsCompleteUnit = False
                        End If
                        bRtnValue = infoSlab.CF_IsCompleteUnit
                    End If
                    If bRtnValue Then
                        'SET Local Var for Conditions
                        If infoSlab.CFNotSet_IsExteriorDoor Then
                            infoSlab.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmSlab, m_iPriceBookID))
                            infoSlab.CFNotSet_IsExteriorDoor = False
                        End If
                        bRtnValue = infoSlab.CF_IsExteriorDoor
                    End If
                    If bRtnValue Then
                        'SET Local Var for Conditions
                        If infoSlab.CFNotSet_IsRemodSize Then
                            infoSlab.CF_IsRemodSize = CustomCondition("IsRemodSize", New CustomPricingConditionParam(pmSlab, m_iPriceBookID))
                            infoSlab.CFNotSet_IsRemodSize = False
                        End If
                        bRtnValue = Not infoSlab.CF_IsRemodSize
                    End If
                    If bRtnValue Then
                        'SET Local Var for Conditions
                        If infoSlab.CFNotSet_IsVinyl Then
                            infoSlab.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmSlab, m_iPriceBookID))
                            infoSlab.CFNotSet_IsVinyl = False
                        End If
                        bRtnValue = Not infoSlab.CF_IsVinyl
                    End If
                End If
                ' The slab add is keyed by the slab's pricing lookup answer from question 34, not
                ' by its hinging answer.
                If bRtnValue Then
                    strAnswer = infoSlab.QV34_Unit_PricingLookupAnswer
                    strExtra = String.Empty
                    strTableName = "XD Stat Add 2017"
                    ' Unlike the unit deductions, this amount is not negated, so it adds to the
                    ' slab price as returned by the table.
                    dScreen = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strTableName, "0", strAnswer, strExtra, m_iPriceBookID)
                    dPriceModTotal = dScreen
                    ' Stored on the panel's own container, so it prices the sub-unit rather than
                    ' the unit.
                    pmSlab.SetPriceModValue("Stationary", dScreen)
                    ' The history gets index k and SubUnitTypes.Panels so the entry can be traced
                    ' to this panel of unit m.
                    AddPricingHistory("Stationary", dScreen, m, k, SubUnitTypes.Panels, -1, "=", 85175, dPriceModTotal, False)
                End If
            Next k 'Close Slab Loop

            ' Unit stationary-deduct rule. It has no series test, requires hinging "S" with the
            ' question visible, and unlike the slab rule requires IsVinyl to be true.
            bRtnValue = (infoWin.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(infoWin.Q20_Unit_Hinging))
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsCompleteUnit Then
                    ' Cached on infoWin, so the "SS" alternative below and later rules reuse it.
                    infoWin.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsCompleteUnit = False
                End If
                bRtnValue = infoWin.CF_IsCompleteUnit
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsExteriorDoor Then
                    infoWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsExteriorDoor = False
                End If
                bRtnValue = infoWin.CF_IsExteriorDoor
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsVinyl Then
                    infoWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsVinyl = False
                End If
                ' Positive test: only vinyl units get this deduction.
                bRtnValue = infoWin.CF_IsVinyl
            End If
            ' Second alternative for the "SS" answer. As with the slab rule, it can only succeed
            ' when the hinging answer is "SS", and it reuses any conditions already cached by the
            ' first alternative.
            If Not bRtnValue Then
                bRtnValue = (infoWin.QV20_Unit_HingingAnswer = "SS" AndAlso IsVisible(infoWin.Q20_Unit_Hinging))
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoWin.CFNotSet_IsCompleteUnit Then
                        infoWin.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        infoWin.CFNotSet_IsCompleteUnit = False
                    End If
                    bRtnValue = infoWin.CF_IsCompleteUnit
                End If
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoWin.CFNotSet_IsExteriorDoor Then
                        infoWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        infoWin.CFNotSet_IsExteriorDoor = False
                    End If
                    bRtnValue = infoWin.CF_IsExteriorDoor
                End If
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoWin.CFNotSet_IsVinyl Then
                        infoWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        infoWin.CFNotSet_IsVinyl = False
                    End If
                    bRtnValue = infoWin.CF_IsVinyl
                End If
            End If
            If bRtnValue Then
                ' The table is keyed by the hinging answer itself, so the selected row depends on
                ' whether the unit answered "S" or "SS".
                strAnswer = infoWin.QV20_Unit_HingingAnswer
                strExtra = String.Empty
                strTableName = "XD Stat Deduct Vinyl"
                dScreen = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strTableName, "0", strAnswer, strExtra, m_iPriceBookID)
                ' Negated into a deduction. For example, a table value of 20 stores -20 under
                ' "Stationary Unit".
                dScreen = dScreen * -1
                dPriceModTotal = dScreen
                pmWin.SetPriceModValue("Stationary Unit", dScreen)
                ' This rule writes "Stationary Unit", a separate modifier from the slab-level
                ' "Stationary" set earlier.
                AddPricingHistory("Stationary Unit", dScreen, m, -1, SubUnitTypes.NONE, -1, "=", 85176, dPriceModTotal, False)
            End If
            ' Hinging rule for any series other than 27, when the hinging question is visible and
            ' its answer is not "SASR".
            bRtnValue = (infoWin.iSeriesID <> 27 AndAlso infoWin.QV20_Unit_HingingAnswer <> "SASR" AndAlso (IsVisible(infoWin.Q20_Unit_Hinging)))
            ' The chained test also excludes "SASL". The visibility check repeats but does not
            ' change the outcome.
            If bRtnValue Then bRtnValue = (infoWin.QV20_Unit_HingingAnswer <> "SASL" AndAlso (IsVisible(infoWin.Q20_Unit_Hinging)))
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsVinyl Then
                    infoWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsVinyl = False
                End If
                ' Inverted: only non-vinyl units continue. The cache filled by earlier rules means
                ' IsVinyl is not evaluated again if already known.
                bRtnValue = Not infoWin.CF_IsVinyl
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsExteriorDoor Then
                    infoWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsExteriorDoor = False
                End If
                bRtnValue = infoWin.CF_IsExteriorDoor
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsThreeWide Then
                    infoWin.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsThreeWide = False
                End If
                ' Positive test: the unit must be three wide.
                bRtnValue = infoWin.CF_IsThreeWide
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsRemodSize Then
                    infoWin.CF_IsRemodSize = CustomCondition("IsRemodSize", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsRemodSize = False
                End If
                ' Inverted: remodel-sized units are excluded.
                bRtnValue = Not infoWin.CF_IsRemodSize
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsSubUnitIncludedFrame Then
                    infoWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bRtnValue = infoWin.CF_IsSubUnitIncludedFrame
            End If
            If bRtnValue Then
                ' Keyed by the hinging answer. VB string literals treat the backslash in the table
                ' name as an ordinary character.
                strAnswer = infoWin.QV20_Unit_HingingAnswer
                strExtra = String.Empty
                strTableName = "XD Hinging 3 Sash\1 Frame 2017"
                dScreen = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strTableName, "0", strAnswer, strExtra, m_iPriceBookID)
                dPriceModTotal = dScreen
                ' "=" replaces any earlier Hinging value on this unit.
                pmWin.SetPriceModValue("Hinging", dScreen)
                AddPricingHistory("Hinging", dScreen, m, -1, SubUnitTypes.NONE, -1, "=", 85178, dPriceModTotal, False)
            End If
            ' Counterpart rule for series 27 only. Because the series tests are opposite, at most
            ' one of these two table rules sets Hinging for a given unit.
            bRtnValue = (infoWin.iSeriesID = 27 AndAlso infoWin.QV20_Unit_HingingAnswer <> "SASR" AndAlso (IsVisible(infoWin.Q20_Unit_Hinging)))
            If bRtnValue Then bRtnValue = (infoWin.QV20_Unit_HingingAnswer <> "SASL" AndAlso (IsVisible(infoWin.Q20_Unit_Hinging)))
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsVinyl Then
                    infoWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsVinyl = False
                End If
                bRtnValue = Not infoWin.CF_IsVinyl
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsExteriorDoor Then
                    infoWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsExteriorDoor = False
                End If
                bRtnValue = infoWin.CF_IsExteriorDoor
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsThreeWide Then
                    infoWin.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsThreeWide = False
                End If
                bRtnValue = infoWin.CF_IsThreeWide
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsRemodSize Then
                    infoWin.CF_IsRemodSize = CustomCondition("IsRemodSize", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsRemodSize = False
                End If
                bRtnValue = Not infoWin.CF_IsRemodSize
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsSubUnitIncludedFrame Then
                    infoWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bRtnValue = infoWin.CF_IsSubUnitIncludedFrame
            End If
            If bRtnValue Then
                strAnswer = infoWin.QV20_Unit_HingingAnswer
                strExtra = String.Empty
                ' The same row selection as the previous rule, but from the series-27 table.
                strTableName = "XD Hinging 3 Sash\1 Frame Ultra 2017"
                dScreen = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strTableName, "0", strAnswer, strExtra, m_iPriceBookID)
                dPriceModTotal = dScreen
                pmWin.SetPriceModValue("Hinging", dScreen)
                AddPricingHistory("Hinging", dScreen, m, -1, SubUnitTypes.NONE, -1, "=", 85179, dPriceModTotal, False)
            End If
            ' Tilt-turn hinging rule for series 38. A series 38 unit can also meet the non-27
            ' hinging rule above. Because this rule runs later and also uses "=", its amount
            ' replaces that one.
            bRtnValue = (infoWin.iSeriesID = 38)
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsTiltTurn Then
                    infoWin.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsTiltTurn = False
                End If
                ' Only the IsTiltTurn condition gates this rule; no hinging answer or visibility
                ' is tested.
                bRtnValue = infoWin.CF_IsTiltTurn
            End If
            If bRtnValue Then
                ' The amount comes from a CustomValue routine evaluated against the unit
                ' container, not from a table lookup.
                dScreen = CustomValue("ReturnTiltTurnHingingPrice", New CustomPricingValueParam(pmWin, m_iPriceBookID))
                dPriceModTotal = dScreen
                pmWin.SetPriceModValue("Hinging", dScreen)
                AddPricingHistory("Hinging", dScreen, m, -1, SubUnitTypes.NONE, -1, "=", 85180, dPriceModTotal, False)
            End If
            ' First Stationary Hardware rule: hinging "S" with the question visible.
            bRtnValue = (infoWin.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(infoWin.Q20_Unit_Hinging))
            ' Checked only after the hinging test passes. A nominal size answer of "Oversized"
            ' excludes the unit.
            If bRtnValue Then bRtnValue = (infoWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsVinyl Then
                    infoWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsVinyl = False
                End If
                bRtnValue = Not infoWin.CF_IsVinyl
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsInswingCasement Then
                    infoWin.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsInswingCasement = False
                End If
                ' The "S" branch requires an inswing casement; the "SS" branch below requires an
                ' inswing French casement instead.
                bRtnValue = infoWin.CF_IsInswingCasement
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsSpecialRadius Then
                    infoWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsSpecialRadius = False
                End If
                ' Inverted: special-radius units are excluded.
                bRtnValue = Not infoWin.CF_IsSpecialRadius
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsSubUnitIncludedFrame Then
                    infoWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bRtnValue = infoWin.CF_IsSubUnitIncludedFrame
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsStatInswgCSpricedAsPict Then
                    infoWin.CF_IsStatInswgCSpricedAsPict = CustomCondition("IsStatInswgCSpricedAsPict", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsStatInswgCSpricedAsPict = False
                End If
                ' Inverted: units whose stationary inswing casement is priced as a picture unit
                ' are excluded.
                bRtnValue = Not infoWin.CF_IsStatInswgCSpricedAsPict
            End If
            ' Second alternative for the "SS" answer, with the same size, vinyl, radius, frame and
            ' priced-as-picture tests as the "S" branch.
            If Not bRtnValue Then
                bRtnValue = (infoWin.QV20_Unit_HingingAnswer = "SS" AndAlso IsVisible(infoWin.Q20_Unit_Hinging))
                If bRtnValue Then bRtnValue = (infoWin.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoWin.CFNotSet_IsVinyl Then
                        infoWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        infoWin.CFNotSet_IsVinyl = False
                    End If
                    bRtnValue = Not infoWin.CF_IsVinyl
                End If
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoWin.CFNotSet_IsInswingFrenchCasement Then
                        infoWin.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        infoWin.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bRtnValue = infoWin.CF_IsInswingFrenchCasement
                End If
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoWin.CFNotSet_IsSpecialRadius Then
                        infoWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        infoWin.CFNotSet_IsSpecialRadius = False
                    End If
                    bRtnValue = Not infoWin.CF_IsSpecialRadius
                End If
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoWin.CFNotSet_IsSubUnitIncludedFrame Then
                        infoWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        infoWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bRtnValue = infoWin.CF_IsSubUnitIncludedFrame
                End If
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoWin.CFNotSet_IsStatInswgCSpricedAsPict Then
                        infoWin.CF_IsStatInswgCSpricedAsPict = CustomCondition("IsStatInswgCSpricedAsPict", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                        infoWin.CFNotSet_IsStatInswgCSpricedAsPict = False
                    End If
                    bRtnValue = Not infoWin.CF_IsStatInswgCSpricedAsPict
                End If
            End If
            If bRtnValue Then
                ' This deduction depends on unit height rather than on an answer, so dScreen first
                ' holds the containing unit's Height.
                dScreen = pmWin.ContainingUnit.Height
                ' LookupPricingDim looks up by the numeric height. The fixed "0", 0 and Nothing
                ' arguments and the price book ID are passed through unchanged.
                dScreen = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingDim("IC\IFC Stat Hinge Deduct 2014", "0", dScreen, 0, Nothing, m_iPriceBookID)
                ' Negated into a deduction before it is added to the running modifier.
                dScreen = dScreen * -1
                ' Captured before the existing value is added, so the history records this rule's
                ' own delta rather than the running total.
                dPriceModTotal = dScreen
                ' Accumulates instead of replacing. For example, with no earlier value and a table
                ' value of 25, the stored Stationary Hardware becomes -25.
                dScreen = dScreen + pmWin.GetPriceModValue("Stationary Hardware")
                pmWin.SetPriceModValue("Stationary Hardware", dScreen)
                ' The "+" tag marks an accumulating entry. dScreen is the new total and
                ' dPriceModTotal is this rule's share.
                AddPricingHistory("Stationary Hardware", dScreen, m, -1, SubUnitTypes.NONE, -1, "+", 85181, dPriceModTotal, False)
            End If
            ' Second Stationary Hardware rule, "SS" only. It has no Oversized or priced-as-picture
            ' test. A unit that passed the "SS" branch of the previous rule also passes this one,
            ' so both deductions accumulate: with a table value of 25 each time, the value goes
            ' from -25 to -50.
            bRtnValue = (infoWin.QV20_Unit_HingingAnswer = "SS" AndAlso IsVisible(infoWin.Q20_Unit_Hinging))
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsVinyl Then
                    infoWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsVinyl = False
                End If
                bRtnValue = Not infoWin.CF_IsVinyl
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsInswingFrenchCasement Then
                    infoWin.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsInswingFrenchCasement = False
                End If
                ' Uses the IsInswingFrenchCasement result already cached by the previous rule when
                ' it got that far.
                bRtnValue = infoWin.CF_IsInswingFrenchCasement
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsSpecialRadius Then
                    infoWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsSpecialRadius = False
                End If
                bRtnValue = Not infoWin.CF_IsSpecialRadius
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsSubUnitIncludedFrame Then
                    infoWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bRtnValue = infoWin.CF_IsSubUnitIncludedFrame
            End If
            If bRtnValue Then
                dScreen = pmWin.ContainingUnit.Height
                ' The same height-keyed table as the previous rule, so the two deductions are
                ' equal for a given height.
                dScreen = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingDim("IC\IFC Stat Hinge Deduct 2014", "0", dScreen, 0, Nothing, m_iPriceBookID)
                dScreen = dScreen * -1
                dPriceModTotal = dScreen
                dScreen = dScreen + pmWin.GetPriceModValue("Stationary Hardware")
                pmWin.SetPriceModValue("Stationary Hardware", dScreen)
                ' A distinct rule integer from the previous rule, so the two accumulations can be
                ' told apart in the history.
                AddPricingHistory("Stationary Hardware", dScreen, m, -1, SubUnitTypes.NONE, -1, "+", 85182, dPriceModTotal, False)
            End If
            ' Third Stationary Hardware rule, for "SS" units that are French casements. It checks
            ' IsFrenchCasement, a separate condition from the inswing variant.
            bRtnValue = (infoWin.QV20_Unit_HingingAnswer = "SS" AndAlso IsVisible(infoWin.Q20_Unit_Hinging))
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsFrenchCasement Then
                    infoWin.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsFrenchCasement = False
                End If
                bRtnValue = infoWin.CF_IsFrenchCasement
            End If
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsSubUnitIncludedFrame Then
                    infoWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bRtnValue = infoWin.CF_IsSubUnitIncludedFrame
            End If
            If bRtnValue Then
                ' Keyed by the unit's pricing lookup answer from question 16, not by the hinging
                ' answer.
                strAnswer = infoWin.QV16_Unit_PricingLookupAnswer
                strExtra = String.Empty
                strTableName = "FrenchCS Stat Hrdw 2017"
                dScreen = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(strTableName, "0", strAnswer, strExtra, m_iPriceBookID)
                ' Negated, then added below, so it further lowers whatever Stationary Hardware
                ' amount the earlier rules left.
                dScreen = dScreen * -1
                dPriceModTotal = dScreen
                dScreen = dScreen + pmWin.GetPriceModValue("Stationary Hardware")
                pmWin.SetPriceModValue("Stationary Hardware", dScreen)
                ' Also tagged "+". A unit meeting all three hardware rules carries the sum of the
                ' three deductions.
                AddPricingHistory("Stationary Hardware", dScreen, m, -1, SubUnitTypes.NONE, -1, "+", 85183, dPriceModTotal, False)
            End If
            ' Performance rule: series 37 and series 38 are both excluded.
            bRtnValue = (infoWin.iSeriesID <> 37)
            If bRtnValue Then bRtnValue = (infoWin.iSeriesID <> 38)
            ' Each test here and on the following lines requires a visible performance question
            ' and an answer other than one listed value. A hidden question therefore fails the
            ' rule whatever its answer, and the rule passes only for a visible answer outside the
            ' eight listed values.
            If bRtnValue Then bRtnValue = (infoWin.QV26_Performance_PerformanceAnswer <> "Standard Performance" AndAlso (IsVisible(infoWin.Q26_Performance_Performance)))
            If bRtnValue Then bRtnValue = (infoWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 3" AndAlso (IsVisible(infoWin.Q26_Performance_Performance)))
            If bRtnValue Then bRtnValue = (infoWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 3 - Not Rated" AndAlso (IsVisible(infoWin.Q26_Performance_Performance)))
            If bRtnValue Then bRtnValue = (infoWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso (IsVisible(infoWin.Q26_Performance_Performance)))
            If bRtnValue Then bRtnValue = (infoWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Dade County" AndAlso (IsVisible(infoWin.Q26_Performance_Performance)))
            If bRtnValue Then bRtnValue = (infoWin.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso (IsVisible(infoWin.Q26_Performance_Performance)))
            If bRtnValue Then bRtnValue = (infoWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso (IsVisible(infoWin.Q26_Performance_Performance)))
            If bRtnValue Then bRtnValue = (infoWin.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso (IsVisible(infoWin.Q26_Performance_Performance)))
            If bRtnValue Then
                'SET Local Var for Conditions
                If infoWin.CFNotSet_IsComponentParts Then
                    infoWin.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmWin, m_iPriceBookID))
                    infoWin.CFNotSet_IsComponentParts = False
                End If
                ' Inverted: units priced as component parts get no performance amount.
                bRtnValue = Not infoWin.CF_IsComponentParts
            End If
            If bRtnValue Then
                ' The performance amount comes from a CustomValue routine evaluated on the unit
                ' container.
                dScreen = CustomValue("ReturnPerformancePrice", New CustomPricingValueParam(pmWin, m_iPriceBookID))
                dPriceModTotal = dScreen
                ' Replaces any earlier Performance value on this unit.
                pmWin.SetPriceModValue("Performance", dScreen)
                AddPricingHistory("Performance", dScreen, m, -1, SubUnitTypes.NONE, -1, "=", 85188, dPriceModTotal, False)
            End If
            ' Glass loop over the Glasses sub-units. It runs after all unit-level rules for unit m
            ' and is skipped when the unit has no glass sub-units.
            For j = 0 To pmWin.lSubUnits(SubUnitTypes.Glasses).Count - 1 'Glass Loop
                Dim pmGlass As PriceModContainer = CType(pmWin.lSubUnits(SubUnitTypes.Glasses).Item(j), PriceModContainer)
                ' The glass info must sit at the same index as its container in the Glasses list.
                Dim infoGlass As GlassInfo_PB7 = lGlassInfos(m)(j)

                ' At glass level only series 37 is excluded, unlike the unit performance rule,
                ' which also excludes 38. The same eight performance answers are excluded, read
                ' from the glass's own question 91.
                bRtnValue = (infoGlass.iSeriesID <> 37 AndAlso infoGlass.QV91_Performance_PerformanceAnswer <> "Standard Performance" AndAlso (IsVisible(infoGlass.Q91_Performance_Performance)))
                If bRtnValue Then bRtnValue = (infoGlass.QV91_Performance_PerformanceAnswer <> "Impact Missile D - Zone 3" AndAlso (IsVisible(infoGlass.Q91_Performance_Performance)))
                If bRtnValue Then bRtnValue = (infoGlass.QV91_Performance_PerformanceAnswer <> "Impact Missile D - Zone 3 - Not Rated" AndAlso (IsVisible(infoGlass.Q91_Performance_Performance)))
                If bRtnValue Then bRtnValue = (infoGlass.QV91_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso (IsVisible(infoGlass.Q91_Performance_Performance)))
                If bRtnValue Then bRtnValue = (infoGlass.QV91_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Dade County" AndAlso (IsVisible(infoGlass.Q91_Performance_Performance)))
                If bRtnValue Then bRtnValue = (infoGlass.QV91_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso (IsVisible(infoGlass.Q91_Performance_Performance)))
                If bRtnValue Then bRtnValue = (infoGlass.QV91_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso (IsVisible(infoGlass.Q91_Performance_Performance)))
                If bRtnValue Then bRtnValue = (infoGlass.QV91_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso (IsVisible(infoGlass.Q91_Performance_Performance)))
                If bRtnValue Then
                    'SET Local Var for Conditions
                    If infoGlass.CFNotSet_IsComponentParts Then
                        ' Evaluated against the glass container and cached on infoGlass, so a
                        ' glass can differ from its unit on IsComponentParts.
                        infoGlass.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmGlass, m_iPriceBookID))
                        infoGlass.CFNotSet_IsComponentParts = False
                    End If
                    bRtnValue = Not infoGlass.CF_IsComponentParts
                End If
                If bRtnValue Then
                    ' The amount comes from a CustomValue routine evaluated on this glass's
                    ' container.
                    dScreen = CustomValue("ReturnHighPerformanceGlassPrice", New CustomPricingValueParam(pmGlass, m_iPriceBookID))
                    dPriceModTotal = dScreen
                    pmGlass.SetPriceModValue("High Performance Glass", dScreen)
                    ' The history gets index j and SubUnitTypes.Glasses so the entry points at
                    ' this glass of unit m.
                    AddPricingHistory("High Performance Glass", dScreen, m, j, SubUnitTypes.Glasses, -1, "=", 85189, dPriceModTotal, False)
                End If
            Next j 'Close Glass Loop
        Next m 'Close Main Unit Loop

    End Sub
#End Region
End Class
