' Computes add-on and deduction price modifiers for each window: complementary parts, custom
' inserts, size limitation, custom units, copper, and several screen options. For each window
' index the method reads question answers stored on its WindowInfo_PB7 and named conditions from
' CustomCondition. When a rule's condition holds, it gets an amount from CustomValue, a fixed
' number or a data lookup. It then stores that amount in the window's PriceModContainer from
' m_lUnitPriceMods and records it with AddPricingHistory. Conditions are cached on the
' WindowInfo_PB7 through paired CF_ and CFNotSet_ fields, so later rules reuse results computed by
' earlier ones. Rules run in a fixed order, and several write the same modifier name, so their
' order decides which write comes last.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Walks the windows by index, so m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at
    ''' least iWindowCount entries at matching positions, and lWsInfos must hold at least
    ''' iWindowsetCount entries. A window count of zero skips the loop and writes nothing. The price
    ''' book passed to every CustomCondition, CustomValue and lookup call comes from the
    ''' m_iPriceBookID field.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S51(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Contribution factor handed to AddPricingHistory with each value; every "=" rule sets it
        ' to the amount just stored, while the laminate "x" step sets it to the looked-up
        ' multiplier instead of the resulting price.
        Dim nContributionFactor As Single
        Dim nReportedValue As Single
        Dim oPMC As NonCS_Pricing.PriceModContainer
        ' wsInfo is set to Nothing only once for the whole call, not once per window, so its value
        ' carries over from one iteration of the outer loop to the next.
        Dim oWi As WindowInfo_PB7, wsInfo As WindowSetInfo_PB7 = Nothing, oGa As GrilleAppInfo_PB7
        Dim sQuote As String, sPricingPart As String, sAttribute As String
        ' Running result of the current rule's condition; each rule rebuilds it from the first
        ' test, and each later step of a rule runs only while it is still True.
        Dim b As Boolean

        ' One pass per window index; the rules inside run in source order, and later rules can
        ' read conditions that earlier rules have already cached on the same WindowInfo_PB7.
        For i As Integer = 0 To iWindowCount - 1
            ' Container for window i; every SetPriceModValue and GetPriceModValue below acts on
            ' it, and it is also handed to each CustomCondition and CustomValue call through the
            ' parameter objects, so those evaluations are made against this window's container.
            oPMC = m_lUnitPriceMods.Item(i)

            oWi = lWinInfos(i)
            oGa = lGaInfos(i)

            ' Finds the first window set whose Windows collection contains this window and stops
            ' there with Exit For; if no set contains it, wsInfo keeps the set found for an
            ' earlier window, or Nothing if no window has matched yet.
            For j As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWi.oWindow) Then
                    wsInfo = lWsInfos(j)
                    Exit For
                End If
            Next

            '--- get complementary items price ---
            If oWi.CFNotSet_ComplementaryItems5Selected Then
                ' Lazy evaluation pattern used throughout: a True CFNotSet_ flag means the
                ' condition has not been computed for this window, so CustomCondition runs once,
                ' its result goes into the matching CF_ field and the flag is cleared. Later rules
                ' that need the same condition read the CF_ field without calling CustomCondition
                ' again.
                oWi.CF_ComplementaryItems5Selected = CustomCondition("ComplementaryItems5Selected", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWi.CFNotSet_ComplementaryItems5Selected = False
            End If
            b = oWi.CF_ComplementaryItems5Selected
            ' Each complementary item rule needs both the item's selection condition and
            ' IsStandAloneComponentParts; the second is checked only when the first holds, so a
            ' window with this item unselected does not evaluate it in this block.
            If b Then
                If oWi.CFNotSet_IsStandAloneComponentParts Then
                    oWi.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsStandAloneComponentParts = False
                End If
                b = oWi.CF_IsStandAloneComponentParts
            End If
            If b Then
                ' The amount comes directly from the named CustomValue script and is recorded with
                ' the "=" operator as a plain assignment; the window index i fills the first index
                ' argument of AddPricingHistory and the other three index arguments are -1.
                nReportedValue = CustomValue("ReturnStandAloneComplementaryPartsPrice5", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Complementary Part 5", nReportedValue)
                AddPricingHistory("Complementary Part 5", nReportedValue, i, -1, -1, -1, "=", 85082, nContributionFactor, False)
            End If

            ' Same two-condition rule as item 5, applied to item 6; if the item 5 rule already
            ' evaluated IsStandAloneComponentParts for this window, the inner check finds its flag
            ' cleared and reuses the stored result.
            If oWi.CFNotSet_ComplementaryItems6Selected Then
                oWi.CF_ComplementaryItems6Selected = CustomCondition("ComplementaryItems6Selected", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWi.CFNotSet_ComplementaryItems6Selected = False
            End If
            b = oWi.CF_ComplementaryItems6Selected
            If b Then
                If oWi.CFNotSet_IsStandAloneComponentParts Then
                    oWi.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsStandAloneComponentParts = False
                End If
                b = oWi.CF_IsStandAloneComponentParts
            End If
            If b Then
                nReportedValue = CustomValue("ReturnStandAloneComplementaryPartsPrice6", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Complementary Part 6", nReportedValue)
                AddPricingHistory("Complementary Part 6", nReportedValue, i, -1, -1, -1, "=", 85083, nContributionFactor, False)
            End If

            ' Item 7 rule; apart from the condition, script and modifier names, it is built
            ' exactly like the item 5 rule, including the shared IsStandAloneComponentParts check.
            If oWi.CFNotSet_ComplementaryItems7Selected Then
                oWi.CF_ComplementaryItems7Selected = CustomCondition("ComplementaryItems7Selected", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWi.CFNotSet_ComplementaryItems7Selected = False
            End If
            b = oWi.CF_ComplementaryItems7Selected
            If b Then
                If oWi.CFNotSet_IsStandAloneComponentParts Then
                    oWi.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsStandAloneComponentParts = False
                End If
                b = oWi.CF_IsStandAloneComponentParts
            End If
            If b Then
                nReportedValue = CustomValue("ReturnStandAloneComplementaryPartsPrice7", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Complementary Part 7", nReportedValue)
                AddPricingHistory("Complementary Part 7", nReportedValue, i, -1, -1, -1, "=", 85084, nContributionFactor, False)
            End If

            ' Item 8 rule; it follows the same pattern, and the standalone condition is computed
            ' here only if none of items 5 to 7 was selected for this window.
            If oWi.CFNotSet_ComplementaryItems8Selected Then
                oWi.CF_ComplementaryItems8Selected = CustomCondition("ComplementaryItems8Selected", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWi.CFNotSet_ComplementaryItems8Selected = False
            End If
            b = oWi.CF_ComplementaryItems8Selected
            If b Then
                If oWi.CFNotSet_IsStandAloneComponentParts Then
                    oWi.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsStandAloneComponentParts = False
                End If
                b = oWi.CF_IsStandAloneComponentParts
            End If
            If b Then
                nReportedValue = CustomValue("ReturnStandAloneComplementaryPartsPrice8", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Complementary Part 8", nReportedValue)
                AddPricingHistory("Complementary Part 8", nReportedValue, i, -1, -1, -1, "=", 85085, nContributionFactor, False)
            End If

            ' Item 9 rule; as with the items above, the selection condition is cached per item,
            ' while the standalone condition is one cached value shared by all of items 5 to 10.
            If oWi.CFNotSet_ComplementaryItems9Selected Then
                oWi.CF_ComplementaryItems9Selected = CustomCondition("ComplementaryItems9Selected", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWi.CFNotSet_ComplementaryItems9Selected = False
            End If
            b = oWi.CF_ComplementaryItems9Selected
            If b Then
                If oWi.CFNotSet_IsStandAloneComponentParts Then
                    oWi.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsStandAloneComponentParts = False
                End If
                b = oWi.CF_IsStandAloneComponentParts
            End If
            If b Then
                nReportedValue = CustomValue("ReturnStandAloneComplementaryPartsPrice9", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Complementary Part 9", nReportedValue)
                AddPricingHistory("Complementary Part 9", nReportedValue, i, -1, -1, -1, "=", 85086, nContributionFactor, False)
            End If

            ' Item 10 rule, the last of the complementary item rules; each of the six writes its
            ' own modifier name, so none of them overwrites another.
            If oWi.CFNotSet_ComplementaryItems10Selected Then
                oWi.CF_ComplementaryItems10Selected = CustomCondition("ComplementaryItems10Selected", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWi.CFNotSet_ComplementaryItems10Selected = False
            End If
            b = oWi.CF_ComplementaryItems10Selected
            If b Then
                If oWi.CFNotSet_IsStandAloneComponentParts Then
                    oWi.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsStandAloneComponentParts = False
                End If
                b = oWi.CF_IsStandAloneComponentParts
            End If
            If b Then
                nReportedValue = CustomValue("ReturnStandAloneComplementaryPartsPrice10", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Complementary Part 10", nReportedValue)
                AddPricingHistory("Complementary Part 10", nReportedValue, i, -1, -1, -1, "=", 85087, nContributionFactor, False)
            End If

            '--- get insert profile price ---
            b = oWi.QV63_ComponentParts_WoodPanelInsertProfileAnswer = "Custom - Raised" AndAlso IsVisible(oWi.Q63_ComponentParts_WoodPanelInsertProfile)
            ' Insert profile rule: the answer must be either "Custom - Raised" or "Custom - Flat"
            ' and the profile question must be visible. The second comparison is tried only when
            ' the first fails, and AndAlso skips the IsVisible call whenever the answer text does
            ' not match.
            If Not b Then
                b = oWi.QV63_ComponentParts_WoodPanelInsertProfileAnswer = "Custom - Flat" AndAlso IsVisible(oWi.Q63_ComponentParts_WoodPanelInsertProfile)
            End If
            If b Then
                ' Both profile answers share one CustomValue script and one modifier name, so in
                ' this method they are priced the same way.
                nReportedValue = CustomValue("ReturnCustomWoodInsertAddonPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Custom Wood Insert", nReportedValue)
                AddPricingHistory("Custom Wood Insert", nReportedValue, i, -1, -1, -1, "=", 85088, nContributionFactor, False)
            End If

            '--- get size limitation price ---
            b = oWi.QV65_InternalUse_ApproveSizeLimitationsAnswer = "Yes"
            ' Unlike most rules here, the size limitation rule tests only the stored answer text
            ' "Yes" and does not call IsVisible on its question, so a hidden question holding that
            ' answer still adds the modifier.
            If b Then
                nReportedValue = CustomValue("ReturnSizeLimitationAddonPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Size Limitation", nReportedValue)
                AddPricingHistory("Size Limitation", nReportedValue, i, -1, -1, -1, "=", 85089, nContributionFactor, False)
            End If

            '--- get custom unit price ---
            If oWi.CFNotSet_IsCustomProcessUnit Then
                ' IsCustomProcessUnit is cached here, and the approval rule further down reuses
                ' it, so that rule does not call CustomCondition again for this window.
                oWi.CF_IsCustomProcessUnit = CustomCondition("IsCustomProcessUnit", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWi.CFNotSet_IsCustomProcessUnit = False
            End If
            b = oWi.CF_IsCustomProcessUnit
            If b Then
                nReportedValue = CustomValue("ReturnCustomUnitAddonPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Custom Unit", nReportedValue)
                AddPricingHistory("Custom Unit", nReportedValue, i, -1, -1, -1, "=", 85090, nContributionFactor, False)
            End If

            '--- get copper price ---
            If oWi.CFNotSet_IsCopperUnit Then
                ' The copper add-on depends on the IsCopperUnit condition alone, with no answer or
                ' visibility test.
                oWi.CF_IsCopperUnit = CustomCondition("IsCopperUnit", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWi.CFNotSet_IsCopperUnit = False
            End If
            b = oWi.CF_IsCopperUnit
            If b Then
                nReportedValue = CustomValue("ReturnCopperUnitAddonPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Copper Addon", nReportedValue)
                AddPricingHistory("Copper Addon", nReportedValue, i, -1, -1, -1, "=", 85091, nContributionFactor, False)
            End If

            ' Second custom unit rule: the approval answer must be exactly "No", again with no
            ' visibility check, and IsCustomProcessUnit must hold. The cached condition is read
            ' only after the answer test passes, so any other approval answer leaves this rule
            ' False even for a custom unit.
            b = oWi.QV66_InternalUse_CustomUnitApprovalAnswer = "No"
            If b Then
                If oWi.CFNotSet_IsCustomProcessUnit Then
                    oWi.CF_IsCustomProcessUnit = CustomCondition("IsCustomProcessUnit", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsCustomProcessUnit = False
                End If
                b = oWi.CF_IsCustomProcessUnit
            End If
            If b Then
                ' No CustomValue call here: the amount is built from zero plus the fixed number
                ' 999998, converted through CDec and stored in the Single variable. Single holds
                ' this whole number exactly, so both the stored modifier and the history entry
                ' receive 999998.
                nReportedValue = 0
                nReportedValue = nReportedValue + CDec(999998)
                nContributionFactor = nReportedValue
                ' A custom unit with approval answer "No" fires both custom unit rules, so the
                ' window carries the "Custom Unit" amount from its script and also this separately
                ' named modifier with the fixed amount.
                oPMC.SetPriceModValue("Custom Unit Contact Milenix Customer Service", nReportedValue)
                AddPricingHistory("Custom Unit Contact Milenix Customer Service", nReportedValue, i, -1, -1, -1, "=", 85092, nContributionFactor, False)
            End If

            '--- get screen price ---
            b = oWi.QV67_HardwareAccessories_ScreenAnswer = "No Screen - No Prep" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
            ' Screen deduction rule, built as a chain of alternatives: each If Not b below tries
            ' the next screen answer only when the earlier ones failed, so the first alternative
            ' that holds ends the search. The answers "No Screen - No Prep", "No Screen" and "Prep
            ' Only" each need IsScreenDeductRequired. "Full Screen Prep Only" also needs
            ' IsPocketWindow before that condition is read.
            If b Then
                If oWi.CFNotSet_IsScreenDeductRequired Then
                    oWi.CF_IsScreenDeductRequired = CustomCondition("IsScreenDeductRequired", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsScreenDeductRequired = False
                End If
                b = oWi.CF_IsScreenDeductRequired
            End If
            If Not b Then
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "No Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    If oWi.CFNotSet_IsScreenDeductRequired Then
                        oWi.CF_IsScreenDeductRequired = CustomCondition("IsScreenDeductRequired", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsScreenDeductRequired = False
                    End If
                    b = oWi.CF_IsScreenDeductRequired
                End If
            End If
            If Not b Then
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Prep Only" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    If oWi.CFNotSet_IsScreenDeductRequired Then
                        oWi.CF_IsScreenDeductRequired = CustomCondition("IsScreenDeductRequired", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsScreenDeductRequired = False
                    End If
                    b = oWi.CF_IsScreenDeductRequired
                End If
            End If
            If Not b Then
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Full Screen Prep Only" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    ' For this answer IsPocketWindow is checked first, and IsScreenDeductRequired
                    ' is read only when the window passes that check.
                    If oWi.CFNotSet_IsPocketWindow Then
                        oWi.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsPocketWindow = False
                    End If
                    b = oWi.CF_IsPocketWindow
                End If
                If b Then
                    If oWi.CFNotSet_IsScreenDeductRequired Then
                        oWi.CF_IsScreenDeductRequired = CustomCondition("IsScreenDeductRequired", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsScreenDeductRequired = False
                    End If
                    b = oWi.CF_IsScreenDeductRequired
                End If
            End If
            If b Then
                nReportedValue = CustomValue("ReturnScreenPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                ' Negating turns the screen price into a deduction: a ReturnScreenPrice result of
                ' 55 is stored and logged as -55 under "Screen".
                nReportedValue = nReportedValue * -1
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Screen", nReportedValue)
                AddPricingHistory("Screen", nReportedValue, i, -1, -1, -1, "=", 85093, nContributionFactor, False)
            End If

            ' Screen add rule: the answer must differ from all three no-screen answers and the
            ' question must be visible. A hidden question makes b False even when every <> test
            ' passes. "Full Screen Prep Only" is not among these exclusions, so a window with that
            ' answer can pass both the deduction above and this rule in the same pass.
            b = oWi.QV67_HardwareAccessories_ScreenAnswer <> "No Screen - No Prep" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
            b = b AndAlso oWi.QV67_HardwareAccessories_ScreenAnswer <> "Prep Only" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
            b = b AndAlso oWi.QV67_HardwareAccessories_ScreenAnswer <> "No Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
            If b Then
                If oWi.CFNotSet_IsScreenAddRequired Then
                    oWi.CF_IsScreenAddRequired = CustomCondition("IsScreenAddRequired", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsScreenAddRequired = False
                End If
                b = oWi.CF_IsScreenAddRequired
            End If
            ' The screen is added only when IsStandAloneComponentPartsScreen is False; the Not
            ' inverts the value read from the cache and leaves the cached field unchanged.
            If b Then
                If oWi.CFNotSet_IsStandAloneComponentPartsScreen Then
                    oWi.CF_IsStandAloneComponentPartsScreen = CustomCondition("IsStandAloneComponentPartsScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsStandAloneComponentPartsScreen = False
                End If
                b = Not oWi.CF_IsStandAloneComponentPartsScreen
            End If
            If b Then
                ' Writes "Screen" with the positive price; if the deduction rule already wrote
                ' "Screen" for this window in this pass, this later call supplies the newer value.
                nReportedValue = CustomValue("ReturnScreenPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Screen", nReportedValue)
                AddPricingHistory("Screen", nReportedValue, i, -1, -1, -1, "=", 85094, nContributionFactor, False)
            End If

            ' A separate "Screen" rule with the same three answer exclusions, requiring
            ' IsLooseScreen and then one further cached condition. It is evaluated independently
            ' of the rule above, so both can fire and write "Screen" one after the other with the
            ' same ReturnScreenPrice amount.
            b = oWi.QV67_HardwareAccessories_ScreenAnswer <> "No Screen - No Prep" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
            b = b AndAlso oWi.QV67_HardwareAccessories_ScreenAnswer <> "Prep Only" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
            b = b AndAlso oWi.QV67_HardwareAccessories_ScreenAnswer <> "No Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
            If b Then
                If oWi.CFNotSet_IsLooseScreen Then
                    oWi.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsLooseScreen = False
                End If
                b = oWi.CF_IsLooseScreen
            End If
            If b Then
                If oWi.CFNotSet_IsVistaLuxe Then
                    oWi.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsVistaLuxe = False
                End If
                b = oWi.CF_IsVistaLuxe
            End If
            If b Then
                nReportedValue = CustomValue("ReturnScreenPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Screen", nReportedValue)
                AddPricingHistory("Screen", nReportedValue, i, -1, -1, -1, "=", 85095, nContributionFactor, False)
            End If

            '--- get folding door screen price ---
            b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
            ' Folding door screen rule: the answer "Pleated Retractable Sliding Screen" with a
            ' visible question, combined with any one of six condition pairs tried in order. The
            ' pairs are complete unit with folding door or window, complete unit with multi slide,
            ' folding door or window with loose frame, loose frame with multi slide, folding door
            ' or window with loose screen, and loose screen with multi slide. Each alternative
            ' repeats the answer test because it rebuilds b from scratch.
            If b Then
                If oWi.CFNotSet_IsCompleteUnit Then
                    oWi.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsCompleteUnit = False
                End If
                b = oWi.CF_IsCompleteUnit
            End If
            If b Then
                If oWi.CFNotSet_IsFoldingDoorOrWindow Then
                    oWi.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                b = oWi.CF_IsFoldingDoorOrWindow
            End If
            ' Example: a window that is not a complete unit but is a folding door with a loose
            ' frame fails the first two pairs at IsCompleteUnit and passes the third, and the
            ' remaining alternatives are skipped because b is True. Thanks to the cache, the
            ' repeated checks of IsCompleteUnit, IsFoldingDoorOrWindow and the others call
            ' CustomCondition only the first time they are reached.
            If Not b Then
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    If oWi.CFNotSet_IsCompleteUnit Then
                        oWi.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsCompleteUnit = False
                    End If
                    b = oWi.CF_IsCompleteUnit
                End If
                If b Then
                    If oWi.CFNotSet_IsMultiSlide Then
                        oWi.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsMultiSlide = False
                    End If
                    b = oWi.CF_IsMultiSlide
                End If
            End If
            If Not b Then
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    If oWi.CFNotSet_IsFoldingDoorOrWindow Then
                        oWi.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    b = oWi.CF_IsFoldingDoorOrWindow
                End If
                If b Then
                    If oWi.CFNotSet_IsLooseFrame Then
                        oWi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsLooseFrame = False
                    End If
                    b = oWi.CF_IsLooseFrame
                End If
            End If
            If Not b Then
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    If oWi.CFNotSet_IsLooseFrame Then
                        oWi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsLooseFrame = False
                    End If
                    b = oWi.CF_IsLooseFrame
                End If
                If b Then
                    If oWi.CFNotSet_IsMultiSlide Then
                        oWi.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsMultiSlide = False
                    End If
                    b = oWi.CF_IsMultiSlide
                End If
            End If
            If Not b Then
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    If oWi.CFNotSet_IsFoldingDoorOrWindow Then
                        oWi.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    b = oWi.CF_IsFoldingDoorOrWindow
                End If
                If b Then
                    If oWi.CFNotSet_IsLooseScreen Then
                        oWi.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsLooseScreen = False
                    End If
                    b = oWi.CF_IsLooseScreen
                End If
            End If
            If Not b Then
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Pleated Retractable Sliding Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    If oWi.CFNotSet_IsLooseScreen Then
                        oWi.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsLooseScreen = False
                    End If
                    b = oWi.CF_IsLooseScreen
                End If
                If b Then
                    If oWi.CFNotSet_IsMultiSlide Then
                        oWi.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsMultiSlide = False
                    End If
                    b = oWi.CF_IsMultiSlide
                End If
            End If
            If b Then
                ' A match stores the folding door screen price under the same "Screen" name the
                ' earlier screen rules use, so for such a window this write comes after theirs.
                nReportedValue = CustomValue("ReturnFoldingDoorScreenPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Screen", nReportedValue)
                AddPricingHistory("Screen", nReportedValue, i, -1, -1, -1, "=", 85096, nContributionFactor, False)
            End If

            '--- get screen laminate price ---
            If oWi.CFNotSet_IsLaminateScreen Then
                ' Screen laminate rule: requires IsLaminateScreen and then IsLooseScreen, which
                ' may already be cached from the screen rules above.
                oWi.CF_IsLaminateScreen = CustomCondition("IsLaminateScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                oWi.CFNotSet_IsLaminateScreen = False
            End If
            b = oWi.CF_IsLaminateScreen
            If b Then
                If oWi.CFNotSet_IsLooseScreen Then
                    oWi.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsLooseScreen = False
                End If
                b = oWi.CF_IsLooseScreen
            End If
            If b Then
                ' Two-step price: the modifier is first set to the plain screen price and logged
                ' with "=", then scaled by a factor from the pricing data and overwritten under
                ' the same name.
                nReportedValue = CustomValue("ReturnScreenPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Screen Laminate", nReportedValue)
                AddPricingHistory("Screen Laminate", nReportedValue, i, -1, -1, -1, "=", 85097, nContributionFactor, False)
                sQuote = oWi.QV16_Unit_PricingLookupAnswer
                sAttribute = String.Empty
                sPricingPart = "Wood Laminate - AW-CS-PW-DHS-DHT-SP-SPT"
                ' The factor is looked up with the fixed pricing part name, the unit pricing
                ' lookup answer as the quote, an empty attribute and the current price book, with
                ' "0" passed as given. DirectCast to VSAPKLibrary is what reaches DataAccess, so
                ' it throws InvalidCastException if this object is not of that type.
                nReportedValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPricingPart, "0", sQuote, sAttribute, m_iPriceBookID)
                nContributionFactor = nReportedValue
                ' Reads the just-stored screen price back from the container and multiplies it by
                ' the factor. For example, a price of 37.5 and a factor of 0.13 give 4.875, which
                ' the rounding to one decimal turns into 4.9. The history entry then uses the "x"
                ' operator, with the factor rather than the price as its contribution.
                nReportedValue = nReportedValue * oPMC.GetPriceModValue("Screen Laminate")
                nReportedValue = Round(nReportedValue, 1, RoundingDirections.Normal)
                oPMC.SetPriceModValue("Screen Laminate", nReportedValue)
                AddPricingHistory("Screen Laminate", nReportedValue, i, -1, -1, -1, "x", 85098, nContributionFactor, False)
            End If

            '--- get screen prep price ---
            b = oWi.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWi.Q28_Unit_SashMaterial)
            ' Screen prep rule, five alternatives tried in order until one holds. They are a
            ' visible non-Fiberglass sash with "Sliding Screen", "Half Screen", "Half Screen Prep
            ' Only", "Sliding Screen Prep", or a visible non-Fiberglass sash with the screen track
            ' answered "Yes". Every alternative requires IsVinyl to be False; the two half screen
            ' ones also need IsSingleHung False, and the other three need IsExteriorDoor True.
            b = b AndAlso oWi.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
            If b Then
                If oWi.CFNotSet_IsVinyl Then
                    oWi.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsVinyl = False
                End If
                ' The Not turns the cached vinyl condition into a requirement that the unit is not
                ' vinyl; a vinyl window fails any alternative whose answer test passes, since each
                ' one checks this.
                b = Not oWi.CF_IsVinyl
            End If
            If b Then
                If oWi.CFNotSet_IsExteriorDoor Then
                    oWi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWi.CFNotSet_IsExteriorDoor = False
                End If
                b = oWi.CF_IsExteriorDoor
            End If
            If Not b Then
                ' Only the first and last alternatives test the sash material, so the half screen
                ' and "Sliding Screen Prep" alternatives can also match windows with a Fiberglass
                ' sash.
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Half Screen" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    b = Not oWi.CF_IsVinyl
                End If
                If b Then
                    If oWi.CFNotSet_IsSingleHung Then
                        oWi.CF_IsSingleHung = CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsSingleHung = False
                    End If
                    b = Not oWi.CF_IsSingleHung
                End If
            End If
            If Not b Then
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Half Screen Prep Only" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    b = Not oWi.CF_IsVinyl
                End If
                If b Then
                    If oWi.CFNotSet_IsSingleHung Then
                        oWi.CF_IsSingleHung = CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsSingleHung = False
                    End If
                    b = Not oWi.CF_IsSingleHung
                End If
            End If
            If Not b Then
                b = oWi.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen Prep" AndAlso IsVisible(oWi.Q67_HardwareAccessories_Screen)
                If b Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    b = Not oWi.CF_IsVinyl
                End If
                If b Then
                    If oWi.CFNotSet_IsExteriorDoor Then
                        oWi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsExteriorDoor = False
                    End If
                    b = oWi.CF_IsExteriorDoor
                End If
            End If
            If Not b Then
                ' The last alternative ignores the screen answer and keys on the screen track
                ' question instead, so a window with a visible "Yes" track answer can get screen
                ' prep even when its screen answer matches none of the alternatives above.
                b = oWi.QV28_Unit_SashMaterialAnswer <> "Fiberglass" AndAlso IsVisible(oWi.Q28_Unit_SashMaterial)
                b = b AndAlso oWi.QV68_HardwareAccessories_ScreenTrackAnswer = "Yes" AndAlso IsVisible(oWi.Q68_HardwareAccessories_ScreenTrack)
                If b Then
                    If oWi.CFNotSet_IsVinyl Then
                        oWi.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsVinyl = False
                    End If
                    b = Not oWi.CF_IsVinyl
                End If
                If b Then
                    If oWi.CFNotSet_IsExteriorDoor Then
                        oWi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWi.CFNotSet_IsExteriorDoor = False
                    End If
                    b = oWi.CF_IsExteriorDoor
                End If
            End If
            If b Then
                ' Stored under its own "Screen Prep" name, so it does not overwrite any "Screen"
                ' or "Screen Laminate" value written earlier for this window.
                nReportedValue = CustomValue("ReturnScreenPrepPrice", New NonCS_Pricing.CustomPricingValueParam(oPMC, m_iPriceBookID))
                nContributionFactor = nReportedValue
                oPMC.SetPriceModValue("Screen Prep", nReportedValue)
                AddPricingHistory("Screen Prep", nReportedValue, i, -1, -1, -1, "=", 85099, nContributionFactor, False)
            End If
        Next
    End Sub

End Class
