' Applies a fixed sequence of price-modifier rules to each window of a pricing job. Results are
' written into that window's PriceModContainer and its glass subunit containers, and each applied
' rule is logged through AddPricingHistory. For every window index, the unit container,
' WindowInfo_PB8 and per-glass GlassInfo_PB8 entries come from parallel collections that must line
' up by index. Each rule builds a Boolean from questionnaire answers, their visibility and named
' custom conditions. Custom conditions are cached on the info objects through CFNotSet_/CF_ flag
' pairs. Rules run top to bottom, so a later rule that sets the same modifier name with "="
' replaces an earlier one's value.
Imports WeltaRia
Imports WeltaRia.PKLibrary.NonCS_Pricing
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Handles windows 0 through iWindowCount - 1, so m_lUnitPriceMods, lWinInfos and lGaInfos must
    ''' each hold an entry for every such index. With iWindowCount of zero the loop body never runs
    ''' and no container is touched. Modifiers go on the unit container, except High Altitude, which
    ''' goes on glass subunit containers. m_iPriceBookID is passed to each CustomCondition,
    ''' CustomValue and LookupPricingAttr call, so every result depends on the active price book.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB8_S121(ByVal iWindowCount As Integer, _
                                         ByVal iMullCount As Integer, _
                                         ByVal iWindowsetCount As Integer, _
                                         ByVal oWrap As AVSAWrapping, _
                                         ByVal wrapProps As WrapInfo_PB8, _
                                         ByVal lWsInfos() As WindowSetInfo_PB8, _
                                         ByVal lMullInfos() As MullInfo_PB8, _
                                         ByVal lWinInfos() As WindowInfo_PB8, _
                                         ByVal lGaInfos() As GrilleAppInfo_PB8, _
                                         ByVal lGlassInfos()() As GlassInfo_PB8, _
                                         ByVal lSlabInfos()() As SlabInfo_PB8, _
                                         ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' dUnrounded carries the value written to the modifier. dTempNum keeps the figure before
        ' any rounding or accumulation, and AddPricingHistory receives both. The two differ only
        ' in the 85 percent Special Color Combo rule and the two Base Price accumulation rules;
        ' everywhere else they are the same number.
        Dim dTempNum As Single
        Dim dUnrounded As Single
        Dim sKey1 As String
        Dim sKey2 As String
        Dim sPLU As String
        ' Reassigned to the current window's unit container at the top of each pass. Every
        ' unit-level SetPriceModValue, GetPriceModValue, DimensionalLookup and condition parameter
        ' in that pass works against it.
        Dim priceModCont As NonCS_Pricing.PriceModContainer
        ' Shared by every rule in the loop. Each rule starts with a fresh assignment rather than
        ' building on the previous rule's result, so no outcome carries from one rule into the
        ' next.
        Dim bConditionResult As Boolean
        ' Holds the glass subunit container at index iGl. It is paired by position with
        ' lGlassInfos(iW)(iGl) inside the glass loop.
        Dim priceModSCont As NonCS_Pricing.PriceModContainer
        Dim win As WindowInfo_PB8
        Dim ws As WindowSetInfo_PB8 = Nothing

        '---------------------------------------------------------------------------------------
        'Custom Pricing Mod Scripting is placed within the CustomPricingMods.vb part of the 
        'pricing library.  Only mods that could not be auto-generated should ever be placed in this method
        'Non-Base-Price mods should all be set (+=) so that the overall price mod effect is apparent
        'Base Pricing mods should be set equal (=)
        '-------PB8------- note that for PB8.x we prefer not to store individual qnum answers in local prop
        '           variables as we found that this actually takes a performance hit.
        '           ('at the end of the day' we did not see any performance gains when the individual 
        '           answers were saved in local variables compared to calling the full path answer method each time)

        For iW As Integer = 0 To iWindowCount - 1
            '--------------------------------------------------
            'Get PriceModContainer object for current window
            '--------------------------------------------------
            priceModCont = MyBase.m_lUnitPriceMods(iW)
            '--------------------------------------------------
            'Get windowinfo object for current window (for performance, answers must be retrieved from here
            'instead of direct lookups using window path)
            '--------------------------------------------------
            win = lWinInfos(iW)
            'Get GrilleAppInfo object for current window
            Dim grilleAppInfo As GrilleAppInfo_PB8 = lGaInfos(iW)
            '----------------------------------------------------
            'Get WindowSetInfo object for current window (for performance, answers regarding the
            'window set grille must be retrieved from here instead of direct lookups using window path)
            '----------------------------------------------------
            For iWs As Integer = 0 To iWindowsetCount - 1
                '------------------------------------------------
                'see if current window is associated with the current windowset; if so we have
                'the windowSetInfo that we want; if not we need to increment to the next set
                '-------------------------------------------------
                If lWsInfos(iWs).windowSet.Windows.Contains(win.oWindow) Then
                    ' The first window set whose Windows collection contains this window's oWindow
                    ' is kept and the search stops. If a window appears in several sets, the
                    ' lowest-indexed set wins.
                    ws = lWsInfos(iWs)
                    Exit For
                End If
            Next
            '-----------------------------------------------------
            'NOTE:  ALL MERGES SHOULD BE PLACED IN THE PARADIGM BUILT IN 
            '       SPECIAL PRICING
            '-----------------------------------------------------
            'Post Merges and Breaks Clean Up (Par 2 of 4)
            '-----------------------------------------------------
            bConditionResult = win.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso _
                IsVisible(win.Q77_HardwareAccessories_StormWindowCombination)
            ' First Special Color Combo rule: it applies when question 77 is answered "Yes" and is
            ' visible, or otherwise when IsLooseCombination holds. AndAlso means IsVisible is
            ' called only when the answer matches, and the fallback runs only when the answer test
            ' fails.
            If Not bConditionResult Then
                ' Caching pattern used by every custom condition here: a True CFNotSet_ flag means
                ' the condition has not yet been computed. CustomCondition then runs once, its
                ' result is stored in the matching CF_ field and the flag is cleared. Later checks
                ' in this method reuse the stored value, and it stays on the object after the
                ' method returns.
                If win.CFNotSet_IsLooseCombination Then
                    ' The condition receives the unit container together with the price book ID.
                    ' Its result therefore reflects this window's container as it stands when the
                    ' condition is first needed.
                    win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseCombination = False
                End If
                ' On this fallback path the rule's outcome is simply the cached loose-combination
                ' flag.
                bConditionResult = win.CF_IsLooseCombination
            End If
            If bConditionResult Then
                '--------------------------------------------
                'Article = Unit Pricing
                '--------------------------------------------
                dUnrounded = CustomValue("ReturnSpecialColorComboPrice", New CustomPricingValueParam(priceModCont, m_iPriceBookID))
                ' No rounding is applied here, so the history entry records the same figure twice.
                dTempNum = dUnrounded
                'Perform any rounding on the customvalue before committing
                'to pricemodvalue or adding pricing history
                priceModCont.SetPriceModValue("Special Color Combo", dUnrounded)
                ' Assignment is logged with "=". Where the later glass rule passes iGl and
                ' SubUnitTypes.Glass, unit-level rules pass -1 and CType(-1, SubUnitTypes) in
                ' those positions.
                AddPricingHistory("Special Color Combo", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "=", 86998, dTempNum, False)
            End If
            '----------------------------------------------------
            'Post Merges and Breaks Clean Up (Par 3 of 4)
            '----------------------------------------------------
            bConditionResult = win.QV191_HardwareAccessories_StormWindowMeshTypeAnswer <> "BetterVue Fiberglass" AndAlso _
               IsVisible(win.Q191_HardwareAccessories_StormWindowMeshType)
            ' Combo Screen Mesh is an OR of five alternatives, each guarded by Not
            ' bConditionResult and tried in order. First: question 191 visible and not "BetterVue
            ' Fiberglass". Then: not loose combination and not IsSULeftandRightScreenInserts; not
            ' loose combination and not IsSULeftScreenInsert; not loose combination and not
            ' IsSURightScreenInsert; not IsCompleteUnit and not IsSUBottomScreenInsert. The first
            ' passing alternative skips the rest, including their CustomCondition calls.
            If Not bConditionResult Then
                If win.CFNotSet_IsLooseCombination Then
                    win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseCombination = False
                End If
                ' Within an alternative the two conditions form an AND. The insert condition is
                ' evaluated only for a window that is not a loose combination, so it can remain
                ' uncached.
                bConditionResult = Not win.CF_IsLooseCombination
                If bConditionResult Then
                    If win.CFNotSet_IsSULeftandRightScreenInserts Then
                        win.CF_IsSULeftandRightScreenInserts = CustomCondition("IsSULeftandRightScreenInserts", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsSULeftandRightScreenInserts = False
                    End If
                    ' Negated: the alternative passes only when the window lacks left-and-right
                    ' screen inserts.
                    bConditionResult = Not win.CF_IsSULeftandRightScreenInserts
                End If
            End If
            ' Reaching this block means the previous alternative ran and already cached
            ' IsLooseCombination, so the guard below finds its flag cleared and no second
            ' CustomCondition call happens.
            If Not bConditionResult Then
                If win.CFNotSet_IsLooseCombination Then
                    win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseCombination = False
                End If
                bConditionResult = Not win.CF_IsLooseCombination
                If bConditionResult Then
                    If win.CFNotSet_IsSULeftScreenInsert Then
                        win.CF_IsSULeftScreenInsert = CustomCondition("IsSULeftScreenInsert", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsSULeftScreenInsert = False
                    End If
                    bConditionResult = Not win.CF_IsSULeftScreenInsert
                End If
            End If
            ' As in the previous alternative, IsLooseCombination is already cached here, so only
            ' IsSURightScreenInsert may need computing.
            If Not bConditionResult Then
                If win.CFNotSet_IsLooseCombination Then
                    win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseCombination = False
                End If
                bConditionResult = Not win.CF_IsLooseCombination
                If bConditionResult Then
                    If win.CFNotSet_IsSURightScreenInsert Then
                        win.CF_IsSURightScreenInsert = CustomCondition("IsSURightScreenInsert", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsSURightScreenInsert = False
                    End If
                    bConditionResult = Not win.CF_IsSURightScreenInsert
                End If
            End If
            ' This last alternative gates on IsCompleteUnit instead of IsLooseCombination. A
            ' window that is a loose combination can therefore still qualify here.
            If Not bConditionResult Then
                If win.CFNotSet_IsCompleteUnit Then
                    win.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsCompleteUnit = False
                End If
                bConditionResult = Not win.CF_IsCompleteUnit
                If bConditionResult Then
                    If win.CFNotSet_IsSUBottomScreenInsert Then
                        win.CF_IsSUBottomScreenInsert = CustomCondition("IsSUBottomScreenInsert", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsSUBottomScreenInsert = False
                    End If
                    bConditionResult = Not win.CF_IsSUBottomScreenInsert
                End If
            End If
            'Perform any rounding on the customvalue before committing
            'to pricemodvalue or adding pricing history
            If bConditionResult Then
                ' Stored with "=", replacing any Combo Screen Mesh value already on the container.
                dUnrounded = CustomValue("ReturnComboScreenMeshPrice", New CustomPricingValueParam(priceModCont, m_iPriceBookID))
                dTempNum = dUnrounded
                priceModCont.SetPriceModValue("Combo Screen Mesh", dUnrounded)
                AddPricingHistory("Combo Screen Mesh", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "=", 86999, dTempNum, False)
            End If
            '----------------------------------------------------
            'Post Merges and Breaks Clean Up (Par 3 of 4)
            '----------------------------------------------------
            bConditionResult = win.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso _
                IsVisible(win.Q77_HardwareAccessories_StormWindowCombination)
            ' Second Special Color Combo rule: an OR over the five "Nth Custom Color" answers to
            ' question 192. For each colour there are two paths. The first passes when question 77
            ' is "Yes" and visible and question 192 equals that colour and is visible. The second
            ' passes when question 192 equals that colour, is visible and IsLooseCombination
            ' holds.
            bConditionResult = bConditionResult AndAlso win.QV192_SpeciesFinishColor_CombinationColorAnswer = "1st Custom Color" AndAlso _
                IsVisible(win.Q192_SpeciesFinishColor_CombinationColor)
            ' Loose-combination path for "1st Custom Color". IsLooseCombination is computed only
            ' when the colour answer and its visibility already match.
            If Not bConditionResult Then
                bConditionResult = win.QV192_SpeciesFinishColor_CombinationColorAnswer = "1st Custom Color" AndAlso _
                    IsVisible(win.Q192_SpeciesFinishColor_CombinationColor)
                ' The colour matched, so only the cached loose-combination flag decides this path.
                If bConditionResult Then
                    If win.CFNotSet_IsLooseCombination Then
                        win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsLooseCombination = False
                    End If
                    bConditionResult = win.CF_IsLooseCombination
                End If
            End If
            ' Storm-combination path for "2nd Custom Color". Each colour contributes one such
            ' block and one loose-combination block, and each block runs only while nothing
            ' earlier has passed.
            If Not bConditionResult Then
                bConditionResult = win.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso _
                    IsVisible(win.Q77_HardwareAccessories_StormWindowCombination)
                bConditionResult = bConditionResult AndAlso win.QV192_SpeciesFinishColor_CombinationColorAnswer = "2nd Custom Color" AndAlso _
                    IsVisible(win.Q192_SpeciesFinishColor_CombinationColor)
            End If
            ' Loose-combination path for "2nd Custom Color".
            If Not bConditionResult Then
                bConditionResult = win.QV192_SpeciesFinishColor_CombinationColorAnswer = "2nd Custom Color" AndAlso _
                    IsVisible(win.Q192_SpeciesFinishColor_CombinationColor)
                If bConditionResult Then
                    If win.CFNotSet_IsLooseCombination Then
                        win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsLooseCombination = False
                    End If
                    bConditionResult = win.CF_IsLooseCombination
                End If
            End If
            ' Storm-combination path for "3rd Custom Color".
            If Not bConditionResult Then
                bConditionResult = win.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso _
                    IsVisible(win.Q77_HardwareAccessories_StormWindowCombination)
                bConditionResult = bConditionResult AndAlso win.QV192_SpeciesFinishColor_CombinationColorAnswer = "3rd Custom Color" AndAlso _
                    IsVisible(win.Q192_SpeciesFinishColor_CombinationColor)
            End If
            ' Loose-combination path for "3rd Custom Color".
            If Not bConditionResult Then
                bConditionResult = win.QV192_SpeciesFinishColor_CombinationColorAnswer = "3rd Custom Color" AndAlso _
                    IsVisible(win.Q192_SpeciesFinishColor_CombinationColor)
                If bConditionResult Then
                    If win.CFNotSet_IsLooseCombination Then
                        win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsLooseCombination = False
                    End If
                    bConditionResult = win.CF_IsLooseCombination
                End If
            End If
            ' Storm-combination path for "4th Custom Color".
            If Not bConditionResult Then
                bConditionResult = win.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso _
                    IsVisible(win.Q77_HardwareAccessories_StormWindowCombination)
                bConditionResult = bConditionResult AndAlso win.QV192_SpeciesFinishColor_CombinationColorAnswer = "4th Custom Color" AndAlso _
                    IsVisible(win.Q192_SpeciesFinishColor_CombinationColor)
            End If
            ' Loose-combination path for "4th Custom Color".
            If Not bConditionResult Then
                bConditionResult = win.QV192_SpeciesFinishColor_CombinationColorAnswer = "4th Custom Color" AndAlso _
                    IsVisible(win.Q192_SpeciesFinishColor_CombinationColor)
                If bConditionResult Then
                    If win.CFNotSet_IsLooseCombination Then
                        win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsLooseCombination = False
                    End If
                    bConditionResult = win.CF_IsLooseCombination
                End If
            End If
            ' Storm-combination path for "5th Custom Color".
            If Not bConditionResult Then
                bConditionResult = win.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso _
                    IsVisible(win.Q77_HardwareAccessories_StormWindowCombination)
                bConditionResult = bConditionResult AndAlso win.QV192_SpeciesFinishColor_CombinationColorAnswer = "5th Custom Color" AndAlso _
                    IsVisible(win.Q192_SpeciesFinishColor_CombinationColor)
            End If
            ' Loose-combination path for "5th Custom Color", the last alternative. If it fails,
            ' the rule does not apply.
            If Not bConditionResult Then
                bConditionResult = win.QV192_SpeciesFinishColor_CombinationColorAnswer = "5th Custom Color" AndAlso _
                    IsVisible(win.Q192_SpeciesFinishColor_CombinationColor)
                If bConditionResult Then
                    If win.CFNotSet_IsLooseCombination Then
                        win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsLooseCombination = False
                    End If
                    bConditionResult = win.CF_IsLooseCombination
                End If
            End If
            'Perform any rounding on the customvalue before committing
            'to pricemodvalue or adding pricing history
            If bConditionResult Then
                ' Reads whatever Combo value is on the unit container at this point, so this rule
                ' depends on that modifier having been set before this method runs.
                dUnrounded = priceModCont.GetPriceModValue("Combo")
                ' 0.85F is a Single literal, so the product stays in Single. For example, a Combo
                ' of 120 gives about 102, and dTempNum keeps that pre-rounding product.
                dUnrounded = dUnrounded * 0.85F
                dTempNum = dUnrounded
                ' This is the only rule in the method that rounds before storing. The stored and
                ' logged value is the rounded one, while the history's separate figure is the
                ' unrounded product.
                dUnrounded = Round(dUnrounded, 1, RoundingDirections.ToNearest)
                ' Uses the same modifier name as the first Special Color Combo rule, also with
                ' "=". When both rules apply to a window, this 85 percent value replaces the
                ' CustomValue result because it runs later.
                priceModCont.SetPriceModValue("Special Color Combo", dUnrounded)
                AddPricingHistory("Special Color Combo", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "=", 87000, dTempNum, False)
            End If
            ' Combo Prep rule: it applies only for answer "Prep Only" to question 77. That answer
            ' excludes "Yes", although the Yes-based rules above can still fire through
            ' IsLooseCombination.
            bConditionResult = win.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Prep Only" AndAlso _
               IsVisible(win.Q77_HardwareAccessories_StormWindowCombination)
            If bConditionResult Then
                '--------------------------------------------
                'Article = Unit Pricing
                '---------------------------------------------------------------
                'Perform Price Lookup based on the unit
                'Parameters:
                '                           Unit = QV16 Unit Pricing Lookup Answer
                '                           Group = "Combo Prep 2017"
                sKey1 = win.QV16_Unit_PricingLookupAnswer
                sKey2 = String.Empty
                sPLU = "Combo Prep 2017"
                ' Looks up the "Combo Prep 2017" group with the unit's question 16 pricing-lookup
                ' answer as the only key. The result is stored as found.
                dUnrounded = DataAccess.LookupPricingAttr(sPLU, "0", sKey1, sKey2, m_iPriceBookID)
                dTempNum = dUnrounded
                'Perform any rounding on the customvalue before committing
                'to pricemodvalue or adding pricing history
                priceModCont.SetPriceModValue("Combo Prep", dUnrounded)
                AddPricingHistory("Combo Prep", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "=", 87001, dTempNum, False)
            End If
            '----------------------------------------------------
            'Post Merges and Breaks Clean Up (Par 4 of 4)
            '----------------------------------------------------
            bConditionResult = win.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso _
                IsVisible(win.Q77_HardwareAccessories_StormWindowCombination)
            ' Storm Insert(s) Glass is an OR of question 77 being "Yes" and visible, then eight
            ' insert custom conditions in order: complete combination, all glass inserts, left and
            ' right, top, left, centre, right and bottom. Once one is true, the later conditions
            ' are neither evaluated nor cached for this window.
            If Not bConditionResult Then
                If win.CFNotSet_IsSUCompleteCombination Then
                    win.CF_IsSUCompleteCombination = CustomCondition("IsSUCompleteCombination", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsSUCompleteCombination = False
                End If
                bConditionResult = win.CF_IsSUCompleteCombination
            End If
            ' Unlike the screen-mesh rule, each glass-insert condition is used as is, without
            ' negation.
            If Not bConditionResult Then
                If win.CFNotSet_IsSUAllGlassInserts Then
                    win.CF_IsSUAllGlassInserts = CustomCondition("IsSUAllGlassInserts", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsSUAllGlassInserts = False
                End If
                bConditionResult = win.CF_IsSUAllGlassInserts
            End If
            If Not bConditionResult Then
                If win.CFNotSet_IsSULeftandRightGlassInserts Then
                    win.CF_IsSULeftandRightGlassInserts = CustomCondition("IsSULeftandRightGlassInserts", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsSULeftandRightGlassInserts = False
                End If
                bConditionResult = win.CF_IsSULeftandRightGlassInserts
            End If
            If Not bConditionResult Then
                If win.CFNotSet_IsSUTopGlassInsert Then
                    win.CF_IsSUTopGlassInsert = CustomCondition("IsSUTopGlassInsert", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsSUTopGlassInsert = False
                End If
                bConditionResult = win.CF_IsSUTopGlassInsert
            End If
            If Not bConditionResult Then
                If win.CFNotSet_IsSULeftGlassInsert Then
                    win.CF_IsSULeftGlassInsert = CustomCondition("IsSULeftGlassInsert", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsSULeftGlassInsert = False
                End If
                bConditionResult = win.CF_IsSULeftGlassInsert
            End If
            If Not bConditionResult Then
                If win.CFNotSet_IsSUCenterGlassInsert Then
                    win.CF_IsSUCenterGlassInsert = CustomCondition("IsSUCenterGlassInsert", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsSUCenterGlassInsert = False
                End If
                bConditionResult = win.CF_IsSUCenterGlassInsert
            End If
            If Not bConditionResult Then
                If win.CFNotSet_IsSURightGlassInsert Then
                    win.CF_IsSURightGlassInsert = CustomCondition("IsSURightGlassInsert", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsSURightGlassInsert = False
                End If
                bConditionResult = win.CF_IsSURightGlassInsert
            End If
            If Not bConditionResult Then
                If win.CFNotSet_IsSUBottomGlassInsert Then
                    win.CF_IsSUBottomGlassInsert = CustomCondition("IsSUBottomGlassInsert", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsSUBottomGlassInsert = False
                End If
                ' Last alternative. If the bottom glass insert condition is also false, no storm
                ' insert glass price is set.
                bConditionResult = win.CF_IsSUBottomGlassInsert
            End If
            'Perform Custom Value Lookup function to determine price based
            'on answers to various questions.
            If bConditionResult Then
                'Attach pricing to unit
                'Perform any rounding on the customvalue before committing
                'to pricemodvalue or adding pricing history
                dUnrounded = CustomValue("ReturnStormWindowInsertGlassTypePrice", New CustomPricingValueParam(priceModCont, m_iPriceBookID))
                ' Stored with "=", replacing any Storm Insert(s) Glass value already present.
                dTempNum = dUnrounded
                priceModCont.SetPriceModValue("Storm Insert(s) Glass", dUnrounded)
                AddPricingHistory("Storm Insert(s) Glass", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "=", 87002, dTempNum, False)
            End If
            '------------------------------------------------------------
            'Base Price: STEP C1 - ADD PRICING FOR CUSTOM GLASS TYPE TO THE STORM INSERT SUBUNIT
            '------------------------------------------------------------
            bConditionResult = win.QV193_HardwareAccessories_StormWindowInsertGlassTypeAnswer = "Custom" AndAlso _
               IsVisible(win.Q193_HardwareAccessories_StormWindowInsertGlassType)
            ' Custom Storm Insert(s) Glass is a separate modifier name from Storm Insert(s) Glass.
            ' A window can carry both when question 193 is "Custom" and visible and an insert
            ' condition above also holds.
            If bConditionResult Then
                'Perform any rounding on the customvalue before committing
                'to pricemodvalue or adding pricing history
                dUnrounded = CustomValue("ReturnCustomStormWindowInsertGlassTypePrice", New CustomPricingValueParam(priceModCont, m_iPriceBookID))
                dTempNum = dUnrounded
                priceModCont.SetPriceModValue("Custom Storm Insert(s) Glass", dUnrounded)
                AddPricingHistory("Custom Storm Insert(s) Glass", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "=", 87003, dTempNum, False)
            End If
            ' Iterates the Glass entry of lSubUnits, cast to List(Of PriceModContainer). The upper
            ' bound is evaluated once before the first pass, and zero glass subunits means the
            ' loop is skipped. lGlassInfos(iW) must list the same glass in the same order, with at
            ' least as many entries, since iGl indexes both.
            For iGl As Integer = 0 To CType(priceModCont.lSubUnits.Item(SubUnitTypes.Glass), System.Collections.Generic.List(Of PriceModContainer)).Count - 1
                priceModSCont = CType(priceModCont.lSubUnits.Item(SubUnitTypes.Glass), System.Collections.Generic.List(Of PriceModContainer)).Item(iGl)
                Dim gi As GlassInfo_PB8 = lGlassInfos(iW)(iGl)
                ' High Altitude applies to glass with iSeriesID 32, 37 or 38, question 194
                ' answered "Yes" and visible, and IsSubUnitIncludedGlass true. That condition is
                ' cached on the GlassInfo_PB8 and evaluated with the glass container, not the unit
                ' container.
                bConditionResult = gi.iSeriesID = 32 AndAlso gi.QV194_Glass_HighAltitudeAnswer = "Yes" AndAlso IsVisible(gi.Q194_Glass_HighAltitude)
                If bConditionResult Then
                    If gi.CFNotSet_IsSubUnitIncludedGlass Then
                        gi.CF_IsSubUnitIncludedGlass = CustomCondition("IsSubUnitIncludedGlass", New CustomPricingConditionParam(priceModSCont, m_iPriceBookID))
                        gi.CFNotSet_IsSubUnitIncludedGlass = False
                    End If
                    bConditionResult = gi.CF_IsSubUnitIncludedGlass
                End If
                ' The three series tests are mutually exclusive, so this fallback helps only when
                ' the series test failed. If the series matched but IsSubUnitIncludedGlass was
                ' False, the later series tests fail as well.
                If Not bConditionResult Then
                    bConditionResult = gi.iSeriesID = 37 AndAlso gi.QV194_Glass_HighAltitudeAnswer = "Yes" AndAlso IsVisible(gi.Q194_Glass_HighAltitude)
                    If bConditionResult Then
                        If gi.CFNotSet_IsSubUnitIncludedGlass Then
                            gi.CF_IsSubUnitIncludedGlass = CustomCondition("IsSubUnitIncludedGlass", New CustomPricingConditionParam(priceModSCont, m_iPriceBookID))
                            gi.CFNotSet_IsSubUnitIncludedGlass = False
                        End If
                        bConditionResult = gi.CF_IsSubUnitIncludedGlass
                    End If
                End If
                If Not bConditionResult Then
                    bConditionResult = gi.iSeriesID = 38 AndAlso gi.QV194_Glass_HighAltitudeAnswer = "Yes" AndAlso IsVisible(gi.Q194_Glass_HighAltitude)
                    If bConditionResult Then
                        If gi.CFNotSet_IsSubUnitIncludedGlass Then
                            gi.CF_IsSubUnitIncludedGlass = CustomCondition("IsSubUnitIncludedGlass", New CustomPricingConditionParam(priceModSCont, m_iPriceBookID))
                            gi.CFNotSet_IsSubUnitIncludedGlass = False
                        End If
                        bConditionResult = gi.CF_IsSubUnitIncludedGlass
                    End If
                End If
                ' Any one series alternative that passed leads here. The price is the same for all
                ' three series.
                If bConditionResult Then
                    '----------------------------
                    'Article = Unit Pricing
                    '--------------------------------------
                    'Perform Price Lookup based on:
                    '                  Unit = Q083 Unit Pricing Lookup Answer
                    '--------------------
                    sKey1 = gi.QV83_Unit_PricingLookupAnswer
                    sKey2 = String.Empty
                    sPLU = "Vinyl High Altitude"
                    ' Looks up the "Vinyl High Altitude" group keyed by this glass subunit's own
                    ' question 83 pricing-lookup answer, not the unit's.
                    dUnrounded = DataAccess.LookupPricingAttr(sPLU, "0", sKey1, sKey2, m_iPriceBookID)
                    dTempNum = dUnrounded
                    'Perform any rounding on the customvalue before committing
                    'to pricemodvalue or adding pricing history
                    priceModSCont.SetPriceModValue("High Altitude", dUnrounded)
                    ' The history entry carries iW, iGl and SubUnitTypes.Glass, so it refers to
                    ' this glass subunit rather than the unit.
                    AddPricingHistory("High Altitude", dUnrounded, iW, iGl, SubUnitTypes.Glass, -1, "=", 87512, dTempNum, False)
                End If
            Next
            '----------------------------------------------------
            'Awning/Impact/Window Sash/Frame: INSULATED GLASS DEDUCT
            '----------------------------------------------------
            bConditionResult = win.iPType = CType(3, ProductTypes) AndAlso win.iSeriesID = 37 AndAlso win.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bConditionResult = bConditionResult AndAlso win.QV23_Glass_GlassAnswer = "Insulated" AndAlso _
                IsVisible(win.Q23_Glass_Glass)
            If bConditionResult Then
                If win.CFNotSet_IsImpact Then
                    win.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsImpact = False
                End If
                bConditionResult = win.CF_IsImpact
            End If
            ' Negated checks: loose frames or sashes and loose glass are excluded here. Loose
            ' frames and sashes are priced by the Base Price accumulation below instead.
            If bConditionResult Then
                If win.CFNotSet_IsLooseFrameOrSash Then
                    win.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseFrameOrSash = False
                End If
                bConditionResult = Not win.CF_IsLooseFrameOrSash
            End If
            If bConditionResult Then
                If win.CFNotSet_IsLooseGlass Then
                    win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseGlass = False
                End If
                bConditionResult = Not win.CF_IsLooseGlass
            End If
            If bConditionResult Then
                If win.CFNotSet_KVWPocketReplacement Then
                    win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_KVWPocketReplacement = False
                End If
                bConditionResult = Not win.CF_KVWPocketReplacement
            End If
            ' All conditions held, so the deduct becomes a modifier of its own.
            If bConditionResult Then
                '------------------------------------
                'Article = Unit Pricing
                '------------------------------------
                'Perform Dimensional Lookup
                'Measurement Sets:  Width = Unit, Height = Unit, Size = Unit
                dUnrounded = DimensionalLookup(priceModCont.ContainingUnit, Nothing, DimensionSets.SizeAndSpacebarType, False, WeltaRia.Data.RoundFirst.UnRounded, "IxvenexCSInsDeduct-Impact", 0)
                dTempNum = dUnrounded
                'Perform any rounding on the customvalue before committing
                'to pricemodvalue or adding pricing history
                priceModCont.SetPriceModValue("Insulated Glass Deduct", dUnrounded)
                AddPricingHistory("Insulated Glass Deduct", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "=", 87513, dTempNum, False)
            End If
            ' Impact loose frame or loose sash: the same table value is added into Base Price
            ' instead of being set as its own modifier. The loose-frame path does not test for
            ' insulated glass. The loose-sash alternative below does, and it runs only if the
            ' loose-frame path fails.
            bConditionResult = win.iPType = CType(3, ProductTypes) AndAlso win.iSeriesID = 37 AndAlso win.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bConditionResult Then
                If win.CFNotSet_IsImpact Then
                    win.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsImpact = False
                End If
                bConditionResult = win.CF_IsImpact
            End If
            ' Unlike the deduct above, this path requires IsLooseFrame to be true.
            If bConditionResult Then
                If win.CFNotSet_IsLooseFrame Then
                    win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseFrame = False
                End If
                bConditionResult = win.CF_IsLooseFrame
            End If
            If bConditionResult Then
                If win.CFNotSet_KVWPocketReplacement Then
                    win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_KVWPocketReplacement = False
                End If
                bConditionResult = Not win.CF_KVWPocketReplacement
            End If
            ' The shared product, series and size tests are repeated because bConditionResult was
            ' overwritten by the failed loose-frame chain.
            If Not bConditionResult Then
                bConditionResult = win.iPType = CType(3, ProductTypes) AndAlso win.iSeriesID = 37 AndAlso win.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bConditionResult = bConditionResult AndAlso win.QV23_Glass_GlassAnswer = "Insulated" AndAlso _
                    IsVisible(win.Q23_Glass_Glass)
                If bConditionResult Then
                    If win.CFNotSet_IsImpact Then
                        win.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsImpact = False
                    End If
                    bConditionResult = win.CF_IsImpact
                End If
                If bConditionResult Then
                    If win.CFNotSet_IsLooseSash Then
                        win.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsLooseSash = False
                    End If
                    bConditionResult = win.CF_IsLooseSash
                End If
                ' A KVW pocket replacement is still excluded on the loose-sash path.
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            If bConditionResult Then
                ' Same table as the separate impact deduct, so a loose frame or sash receives the
                ' same figure folded into the base.
                dUnrounded = DimensionalLookup(priceModCont.ContainingUnit, Nothing, DimensionSets.SizeAndSpacebarType, False, WeltaRia.Data.RoundFirst.UnRounded, "IxvenexCSInsDeduct-Impact", 0)
                dTempNum = dUnrounded
                ' Accumulation step: dTempNum keeps the looked-up amount and dUnrounded becomes
                ' that amount plus the current Base Price. For example, a lookup of 30 with a Base
                ' Price of 400 writes 430, logged with "+" and 30 as the separate figure.
                dUnrounded += priceModCont.GetPriceModValue("Base Price")
                priceModCont.SetPriceModValue("Base Price", dUnrounded)
                'Perform any rounding on the customvalue before committing
                'to pricemodvalue or adding pricing history
                AddPricingHistory("Base Price", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "+", 87514, dTempNum, False)
            End If
            ' Non-impact counterpart of the impact deduct, with two differences. Impact status
            ' comes from question 26 being "Non-Impact" and visible instead of IsImpact. The
            ' "IxvenexCSInsDeduct-NonImpact" table is used. Because it writes the same modifier
            ' name with "=", it replaces the impact value if both chains pass.
            bConditionResult = win.iPType = CType(3, ProductTypes) AndAlso win.iSeriesID = 37 AndAlso win.QV26_Performance_PerformanceAnswer = "Non-Impact" AndAlso _
               IsVisible(win.Q26_Performance_Performance)
            bConditionResult = bConditionResult AndAlso win.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bConditionResult = bConditionResult AndAlso win.QV23_Glass_GlassAnswer = "Insulated" AndAlso _
                IsVisible(win.Q23_Glass_Glass)
            ' Exclusions are checked in the same order as the impact deduct, reusing any flags
            ' cached there.
            If bConditionResult Then
                If win.CFNotSet_IsLooseFrameOrSash Then
                    win.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseFrameOrSash = False
                End If
                bConditionResult = Not win.CF_IsLooseFrameOrSash
            End If
            If bConditionResult Then
                If win.CFNotSet_IsLooseGlass Then
                    win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseGlass = False
                End If
                bConditionResult = Not win.CF_IsLooseGlass
            End If
            If bConditionResult Then
                If win.CFNotSet_KVWPocketReplacement Then
                    win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_KVWPocketReplacement = False
                End If
                bConditionResult = Not win.CF_KVWPocketReplacement
            End If
            ' Stored with "=" under Insulated Glass Deduct.
            If bConditionResult Then
                dUnrounded = DimensionalLookup(priceModCont.ContainingUnit, Nothing, DimensionSets.SizeAndSpacebarType, False, WeltaRia.Data.RoundFirst.UnRounded, "IxvenexCSInsDeduct-NonImpact", 0)
                dTempNum = dUnrounded
                'Perform any rounding on the customvalue before committing
                'to pricemodvalue or adding pricing history
                priceModCont.SetPriceModValue("Insulated Glass Deduct", dUnrounded)
                AddPricingHistory("Insulated Glass Deduct", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "=", 87515, dTempNum, False)
            End If
            ' Non-impact loose frame or loose sash. This mirrors the impact Base Price
            ' accumulation, with the question 26 answer in place of IsImpact.
            bConditionResult = win.iPType = CType(3, ProductTypes) AndAlso win.iSeriesID = 37 AndAlso win.QV26_Performance_PerformanceAnswer = "Non-Impact" AndAlso _
               IsVisible(win.Q26_Performance_Performance)
            bConditionResult = bConditionResult AndAlso win.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bConditionResult Then
                If win.CFNotSet_IsLooseFrame Then
                    win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseFrame = False
                End If
                bConditionResult = win.CF_IsLooseFrame
            End If
            If bConditionResult Then
                If win.CFNotSet_KVWPocketReplacement Then
                    win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_KVWPocketReplacement = False
                End If
                bConditionResult = Not win.CF_KVWPocketReplacement
            End If
            ' Loose-sash alternative, tried only when the loose-frame path failed. It re-tests
            ' everything, including insulated glass.
            If Not bConditionResult Then
                bConditionResult = win.iPType = CType(3, ProductTypes) AndAlso win.iSeriesID = 37 AndAlso win.QV26_Performance_PerformanceAnswer = "Non-Impact" AndAlso _
                   IsVisible(win.Q26_Performance_Performance)
                bConditionResult = bConditionResult AndAlso win.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bConditionResult = bConditionResult AndAlso win.QV23_Glass_GlassAnswer = "Insulated" AndAlso _
                    IsVisible(win.Q23_Glass_Glass)
                If bConditionResult Then
                    If win.CFNotSet_IsLooseSash Then
                        win.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_IsLooseSash = False
                    End If
                    bConditionResult = win.CF_IsLooseSash
                End If
                If bConditionResult Then
                    If win.CFNotSet_KVWPocketReplacement Then
                        win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                        win.CFNotSet_KVWPocketReplacement = False
                    End If
                    bConditionResult = Not win.CF_KVWPocketReplacement
                End If
            End If
            ' The non-impact table value is added into Base Price.
            If bConditionResult Then
                dUnrounded = DimensionalLookup(priceModCont.ContainingUnit, Nothing, DimensionSets.SizeAndSpacebarType, False, WeltaRia.Data.RoundFirst.UnRounded, "IxvenexCSInsDeduct-NonImpact", 0)
                dTempNum = dUnrounded
                ' Adds to Base Price as it stands after any earlier addition in this method. A
                ' window meeting both the impact and the non-impact accumulation chains therefore
                ' gets both amounts added.
                dUnrounded += priceModCont.GetPriceModValue("Base Price")
                priceModCont.SetPriceModValue("Base Price", dUnrounded)
                'Perform any rounding on the customvalue before committing
                'to pricemodvalue or adding pricing history
                AddPricingHistory("Base Price", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "+", 87516, dTempNum, False)
            End If
            '----------------------------------------------------
            'Awning/Impact/Window Sash/Frame: AWNING INSULATED GLASS DEDUCT
            '----------------------------------------------------
            bConditionResult = win.iSeriesID = 37 AndAlso win.QV17_Unit_NominalSizeAnswer <> "Oversized"
            ' Awning impact deduct. Unlike the rules above it has no product-type test, but it
            ' requires IsAwning in addition to IsImpact, and it uses "IxvenexAWNInsDeduct-Impact".
            ' It writes Insulated Glass Deduct with "=", so for a window that also met an earlier
            ' deduct chain, this awning value is the one left.
            bConditionResult = bConditionResult AndAlso win.QV23_Glass_GlassAnswer = "Insulated" AndAlso _
                IsVisible(win.Q23_Glass_Glass)
            If bConditionResult Then
                ' IsAwning is computed only after the series, size and insulated-glass tests pass.
                If win.CFNotSet_IsAwning Then
                    win.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsAwning = False
                End If
                bConditionResult = win.CF_IsAwning
            End If
            If bConditionResult Then
                If win.CFNotSet_IsImpact Then
                    win.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsImpact = False
                End If
                bConditionResult = win.CF_IsImpact
            End If
            ' Same exclusions as the other deduct rules: loose frame or sash, loose glass and KVW
            ' pocket replacement.
            If bConditionResult Then
                If win.CFNotSet_IsLooseFrameOrSash Then
                    win.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseFrameOrSash = False
                End If
                bConditionResult = Not win.CF_IsLooseFrameOrSash
            End If
            If bConditionResult Then
                If win.CFNotSet_IsLooseGlass Then
                    win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_IsLooseGlass = False
                End If
                bConditionResult = Not win.CF_IsLooseGlass
            End If
            If bConditionResult Then
                If win.CFNotSet_KVWPocketReplacement Then
                    win.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(priceModCont, m_iPriceBookID))
                    win.CFNotSet_KVWPocketReplacement = False
                End If
                bConditionResult = Not win.CF_KVWPocketReplacement
            End If
            If bConditionResult Then
                '------------------------------------
                'Article = Unit Pricing
                '------------------------------------
                'Perform Dimensional Lookup
                'Measurement Sets:  Width = Unit, Height = Unit, Size = Unit
                dUnrounded = DimensionalLookup(priceModCont.ContainingUnit, Nothing, DimensionSets.SizeAndSpacebarType, False, WeltaRia.Data.RoundFirst.UnRounded, "IxvenexAWNInsDeduct-Impact", 0)
                ' The looked-up figure is stored unchanged, so the history entry records it twice.
                dTempNum = dUnrounded
                'Perform any rounding on the customvalue before committing
                'to pricemodvalue or adding pricing history
                priceModCont.SetPriceModValue("Insulated Glass Deduct", dUnrounded)
                ' This is the last rule. The next pass of the window loop starts again from the
                ' first Special Color Combo rule.
                AddPricingHistory("Insulated Glass Deduct", dUnrounded, iW, -1, CType(-1, SubUnitTypes), -1, "=", 87517, dTempNum, False)
            End If
        Next
    End Sub
End Class
