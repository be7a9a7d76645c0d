' Applies per-window vinyl price adjustments to each window's PriceModContainer by walking chains
' of questionnaire answers, visibility checks and custom conditions. For each window index the
' method reads that window's WindowInfo_PB8 and tests a fixed sequence of rules. When a rule
' matches, it writes one of three price mods (Non-Standard Screen Size, Non-Standard Combo Size or
' Non-Standard Size) and records the change through AddPricingHistory. Custom-condition results
' are cached on the WindowInfo_PB8 through paired CF_ and CFNotSet_ fields, so each one is
' evaluated at most once per window. Rule order matters because later rules multiply, add to or
' overwrite what earlier rules stored.
Imports System.Math


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "PB-8 Vinyl Adjustments"

    ''' <summary>
    ''' Loops over the first iWindowCount windows. m_lUnitPriceMods, lWinInfos and lGaInfos are
    ''' indexed by the same window position, so each must hold at least iWindowCount entries or the
    ''' indexing throws. A count of zero leaves every price mod untouched. lWsInfos is scanned only
    ''' up to iWindowsetCount entries.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB8_S59(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
                                          ByVal oWrap As AVSAWrapping, _
                                          ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, _
                                          ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, _
                                          ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' Value passed to AddPricingHistory as the prior figure, and what it holds depends on the
        ' rule. For the multiplying screen rules it is the factor 2. For the = rules it is the new
        ' value itself. For the + rules it is the increment before the stored value is added.
        Dim dPrevVal As Single
        ' Holds a looked-up or custom-computed charge before it is combined with, or replaces, the
        ' stored price mod.
        Dim dCurValue As Single
        ' Set to the first window set whose Windows collection contains the current window. When
        ' no set matches, it keeps the value found for an earlier window, or stays Nothing for the
        ' first window.
        Dim wsiCur As WindowSetInfo_PB8 = Nothing

        Dim sPLMLookupCode As String

        Dim sSubCategory As String
        Dim sModifier As String

        ' Running result shared by every rule. Each rule group either reassigns it outright or, in
        ' a fallback branch, retries only when the earlier branch left it False.
        Dim bCondition As Boolean

        For iWindow As Integer = 0 To iWindowCount - 1

            ' DirectCast throws InvalidCastException if the entry at this index is not a
            ' PriceModContainer. Every price mod read and write for the window goes through pm,
            ' which is also passed to each custom condition and custom value call.
            Dim pm As PriceModContainer = DirectCast(m_lUnitPriceMods(iWindow), PriceModContainer)
            Dim wwinfo As WindowInfo_PB8 = lWinInfos(iWindow)
            Dim winfo As GrilleAppInfo_PB8 = lGaInfos(iWindow)

            ' Linear search that stops at the first match, so a window contained in several sets
            ' takes the lowest-indexed one.
            For iWindowSet As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowSet).windowSet.Windows.Contains(wwinfo.oWindow) Then
                    wsiCur = lWsInfos(iWindowSet)
                    Exit For
                End If
            Next

            ' First alternative for the screen upcharge: a visible Complete Unit answer plus a
            ' visible Sliding Screen answer, followed by the cached custom conditions. AndAlso
            ' short-circuits, so IsVisible is only called when the answer string already matches.
            bCondition = wwinfo.QV39_Unit_UnitTypeAnswer = "Complete Unit" AndAlso IsVisible(wwinfo.Q39_Unit_UnitType)
            If bCondition Then
                bCondition = wwinfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(wwinfo.Q67_HardwareAccessories_Screen)
            End If
            If bCondition Then
                ' Lazy cache: CustomCondition runs only while the CFNotSet flag is still True. The
                ' result is then stored and the flag cleared, so every later IsFourWide check on
                ' this window reuses it, including those in the fallback branches below. Every
                ' other CF_ field in this method follows the same pattern.
                If wwinfo.CFNotSet_IsFourWide Then
                    wwinfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsFourWide = False
                End If
                bCondition = wwinfo.CF_IsFourWide
            End If

            If bCondition Then
                If wwinfo.CFNotSet_IsGAireAdjustedCutDownCharges Then
                    wwinfo.CF_IsGAireAdjustedCutDownCharges = CustomCondition("IsGAireAdjustedCutDownCharges", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsGAireAdjustedCutDownCharges = False
                End If
                ' Negated test, so the chain continues only when IsGAireAdjustedCutDownCharges is
                ' False. This first alternative never checks the Oversized nominal size answer,
                ' unlike the custom-sizing alternatives that follow.
                bCondition = Not wwinfo.CF_IsGAireAdjustedCutDownCharges
            End If

            If bCondition Then
                If wwinfo.CFNotSet_IsGAireNoCutDown4Wide Then
                    wwinfo.CF_IsGAireNoCutDown4Wide = CustomCondition("IsGAireNoCutDown4Wide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsGAireNoCutDown4Wide = False
                End If
                ' Continues only when IsGAireNoCutDown4Wide is False.
                bCondition = Not wwinfo.CF_IsGAireNoCutDown4Wide
            End If

            If bCondition Then
                If wwinfo.CFNotSet_IsGAireNoCutDownHeight Then
                    wwinfo.CF_IsGAireNoCutDownHeight = CustomCondition("IsGAireNoCutDownHeight", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsGAireNoCutDownHeight = False
                End If
                ' Continues only when IsGAireNoCutDownHeight is False.
                bCondition = Not wwinfo.CF_IsGAireNoCutDownHeight
            End If

            If bCondition Then
                If wwinfo.CFNotSet_IsSlidingDoor Then
                    wwinfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsSlidingDoor = False
                End If
                ' IsSlidingDoor must be True, the opposite polarity of the three GAire conditions
                ' above.
                bCondition = wwinfo.CF_IsSlidingDoor
            End If

            If bCondition Then
                If wwinfo.CFNotSet_IsVinyl Then
                    wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsVinyl = False
                End If
                ' Requires IsVinyl to be False for this alternative to match.
                bCondition = Not wwinfo.CF_IsVinyl
            End If

            'Custom sizing for a 3 panel complete unit
            If Not bCondition Then
                ' Tried only when the first alternative failed. iCustomSizing 3 adds a
                ' non-Oversized requirement on top of the same Complete Unit and Sliding Screen
                ' answers. CF_ values already evaluated by the first alternative come from cache,
                ' so CustomCondition is not called again for them.
                bCondition = wwinfo.iCustomSizing = 3 AndAlso _
                          wwinfo.QV39_Unit_UnitTypeAnswer = "Complete Unit" AndAlso IsVisible(wwinfo.Q39_Unit_UnitType)
                If bCondition Then
                    ' bCondition is already True here, so each AndAlso chain reduces to the
                    ' nominal size check and then the screen check.
                    bCondition = bCondition AndAlso (wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                    bCondition = bCondition AndAlso wwinfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(wwinfo.Q67_HardwareAccessories_Screen)
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsFourWide Then
                        wwinfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsFourWide = False
                    End If
                    bCondition = wwinfo.CF_IsFourWide
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsGAireAdjustedCutDownCharges Then
                        wwinfo.CF_IsGAireAdjustedCutDownCharges = CustomCondition("IsGAireAdjustedCutDownCharges", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsGAireAdjustedCutDownCharges = False
                    End If
                    bCondition = Not wwinfo.CF_IsGAireAdjustedCutDownCharges
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsGAireNoCutDown4Wide Then
                        wwinfo.CF_IsGAireNoCutDown4Wide = CustomCondition("IsGAireNoCutDown4Wide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsGAireNoCutDown4Wide = False
                    End If
                    bCondition = Not wwinfo.CF_IsGAireNoCutDown4Wide
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsGAireNoCutDownHeight Then
                        wwinfo.CF_IsGAireNoCutDownHeight = CustomCondition("IsGAireNoCutDownHeight", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsGAireNoCutDownHeight = False
                    End If
                    bCondition = Not wwinfo.CF_IsGAireNoCutDownHeight
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsSlidingDoor Then
                        wwinfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = wwinfo.CF_IsSlidingDoor
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsVinyl Then
                        wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not wwinfo.CF_IsVinyl
                End If
            End If

            'Custom sizing for a 4 panel complete unit
            If Not bCondition Then
                ' iCustomSizing 4 alternative. It has the same checks as the 3 alternative except
                ' that IsGAireNoCutDownHeight is not tested, so a window for which that condition
                ' is True can still match here.
                bCondition = wwinfo.iCustomSizing = 4 AndAlso _
                          wwinfo.QV39_Unit_UnitTypeAnswer = "Complete Unit" AndAlso IsVisible(wwinfo.Q39_Unit_UnitType)
                If bCondition Then
                    bCondition = bCondition AndAlso (wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                    bCondition = bCondition AndAlso wwinfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(wwinfo.Q67_HardwareAccessories_Screen)
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsFourWide Then
                        wwinfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsFourWide = False
                    End If
                    bCondition = wwinfo.CF_IsFourWide
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsGAireAdjustedCutDownCharges Then
                        wwinfo.CF_IsGAireAdjustedCutDownCharges = CustomCondition("IsGAireAdjustedCutDownCharges", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsGAireAdjustedCutDownCharges = False
                    End If
                    bCondition = Not wwinfo.CF_IsGAireAdjustedCutDownCharges
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsGAireNoCutDown4Wide Then
                        wwinfo.CF_IsGAireNoCutDown4Wide = CustomCondition("IsGAireNoCutDown4Wide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsGAireNoCutDown4Wide = False
                    End If
                    bCondition = Not wwinfo.CF_IsGAireNoCutDown4Wide
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsSlidingDoor Then
                        wwinfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = wwinfo.CF_IsSlidingDoor
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsVinyl Then
                        wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not wwinfo.CF_IsVinyl
                End If
            End If

            If Not bCondition Then
                ' Double Sliding Screen alternative. It needs only a nominal size other than
                ' Oversized and a visible screen answer; no unit type or custom condition is
                ' checked. The nominal size answer is compared without a visibility check.
                bCondition = wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCondition Then
                    bCondition = bCondition _
                            AndAlso wwinfo.QV67_HardwareAccessories_ScreenAnswer = "Double Sliding Screen" AndAlso IsVisible(wwinfo.Q67_HardwareAccessories_Screen)
                End If
            End If

            If Not bCondition Then
                ' Left & Right sub-unit alternative. It requires a visible sub-unit answer, a
                ' visible Sliding Screen answer, and the IsFourWide, IsLooseScreen and
                ' IsSlidingDoor conditions all True.
                bCondition = wwinfo.QV76_Unit_SubUnitTypeAnswer = "Left & Right" AndAlso IsVisible(wwinfo.Q76_Unit_SubUnitType)
                If bCondition Then
                    bCondition = bCondition _
                            AndAlso wwinfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(wwinfo.Q67_HardwareAccessories_Screen)

                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsFourWide Then
                        wwinfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsFourWide = False
                    End If
                    bCondition = wwinfo.CF_IsFourWide
                End If

                If bCondition Then

                    ' IsLooseScreen is evaluated only in this alternative, so it is computed only
                    ' for windows that reach this point.
                    If wwinfo.CFNotSet_IsLooseScreen Then
                        wwinfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsLooseScreen = False
                    End If

                    bCondition = wwinfo.CF_IsLooseScreen
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsSlidingDoor Then
                        wwinfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = wwinfo.CF_IsSlidingDoor
                End If
            End If


            'rule 3
            'Large movable screen in a multi-wide vinyl unit has an upcharge of 2.00 per unit for the screen.
            'Placed at the top to trump rule #5 which is to apply insect screen to hdl or sdl
            If bCondition Then
                ' dChargePerWin becomes 2, and the stored Non-Standard Screen Size is multiplied
                ' by it and logged with mode x. For example, a stored 5 becomes 10, and the
                ' history records 10 with previous value 2. A stored 0 stays 0, so this rule only
                ' scales a charge that already exists.
                Dim dChargePerWin As Single = 0


                dChargePerWin = dChargePerWin + 2

                dPrevVal = dChargePerWin
                ' GetPriceModValue reads the current stored screen charge for this window, and the
                ' product then replaces it.
                dChargePerWin = dChargePerWin * pm.GetPriceModValue("Non-Standard Screen Size")

                pm.SetPriceModValue("Non-Standard Screen Size", dChargePerWin)

                ' The arguments -1, SubUnitTypes.AllTypes and -1 are passed the same way by every
                ' history call in this method. 87239 is this rule's fixed identifier, and each
                ' later rule passes its own distinct one.
                AddPricingHistory("Non-Standard Screen Size", dChargePerWin, iWindow, -1, SubUnitTypes.AllTypes, -1, "x", 87239, dPrevVal, False)
            End If

            ' bCondition is reassigned here, so the AFA rule is evaluated independently of whether
            ' rule 3 matched. A visible AFA hinging answer with a visible Sliding Screen answer,
            ' IsThreeWide True and IsVinyl False matches directly, with no nominal size check.
            bCondition = wwinfo.QV20_Unit_HingingAnswer = "AFA" AndAlso IsVisible(wwinfo.Q20_Unit_Hinging)
            If bCondition Then
                bCondition = bCondition AndAlso wwinfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(wwinfo.Q67_HardwareAccessories_Screen)

            End If

            If bCondition Then
                If wwinfo.CFNotSet_IsThreeWide Then
                    wwinfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsThreeWide = False
                End If
                ' IsThreeWide is cached like the other flags and reused by both custom-sizing
                ' fallbacks below.
                bCondition = wwinfo.CF_IsThreeWide
            End If

            If bCondition Then
                If wwinfo.CFNotSet_IsVinyl Then
                    wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not wwinfo.CF_IsVinyl
            End If

            'Custom sizing for a vinyl 3 panel unit AFA
            If Not bCondition Then
                ' Fallback for iCustomSizing 3 with AFA hinging. It adds the non-Oversized
                ' requirement to the same hinging and screen answers, then reuses the cached
                ' IsThreeWide and IsVinyl values.
                bCondition = wwinfo.iCustomSizing = 3 AndAlso _
                wwinfo.QV20_Unit_HingingAnswer = "AFA" AndAlso IsVisible(wwinfo.Q20_Unit_Hinging)
                If bCondition Then
                    bCondition = bCondition AndAlso (wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized") _
                        AndAlso wwinfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(wwinfo.Q67_HardwareAccessories_Screen)

                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsThreeWide Then
                        wwinfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = wwinfo.CF_IsThreeWide
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsVinyl Then
                        wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not wwinfo.CF_IsVinyl
                End If

            End If

            'Custom sizing for a vinyl 4 panel unit AFA
            If Not bCondition Then
                ' Fallback for iCustomSizing 4, identical to the 3 fallback apart from the sizing
                ' value.
                bCondition = wwinfo.iCustomSizing = 4 AndAlso _
                wwinfo.QV20_Unit_HingingAnswer = "AFA" AndAlso IsVisible(wwinfo.Q20_Unit_Hinging)
                If bCondition Then
                    bCondition = bCondition AndAlso (wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized") _
                        AndAlso wwinfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(wwinfo.Q67_HardwareAccessories_Screen)
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsThreeWide Then
                        wwinfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsThreeWide = False
                    End If
                    bCondition = wwinfo.CF_IsThreeWide
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsVinyl Then
                        wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not wwinfo.CF_IsVinyl
                End If

            End If


            ' Same doubling as rule 3 but logged with identifier 87240. A window that matches both
            ' rule 3 and this rule has its screen charge multiplied twice, for example 5 to 10 to
            ' 20.
            If bCondition Then
                Dim dChargePerWin As Single = 0


                dChargePerWin = dChargePerWin + 2

                dPrevVal = dChargePerWin
                dChargePerWin = dChargePerWin * pm.GetPriceModValue("Non-Standard Screen Size")

                pm.SetPriceModValue("Non-Standard Screen Size", dChargePerWin)

                AddPricingHistory("Non-Standard Screen Size", dChargePerWin, iWindow, -1, SubUnitTypes.AllTypes, -1, "x", 87240, dPrevVal, False)
            End If


            'Custom condition - an approved octagon vent clears the screen charge

            If wwinfo.CFNotSet_IsApprovedOctagonVent Then
                ' IsApprovedOctagonVent is evaluated for every window regardless of earlier
                ' results. When True, the screen charge is overwritten with 0 using mode =,
                ' discarding any doubling applied above. The override depends on running after
                ' both multiplying rules.
                wwinfo.CF_IsApprovedOctagonVent = CustomCondition("IsApprovedOctagonVent", New CustomPricingConditionParam(pm, m_iPriceBookID))
                wwinfo.CFNotSet_IsApprovedOctagonVent = False
            End If

            bCondition = wwinfo.CF_IsApprovedOctagonVent

            If bCondition Then
                Dim dChargePerWin As Single = 0


                dPrevVal = dChargePerWin
                ' dPrevVal equals the new value 0 here, so the history shows 0 for both the value
                ' and the previous figure.
                pm.SetPriceModValue("Non-Standard Screen Size", dChargePerWin)

                AddPricingHistory("Non-Standard Screen Size", dChargePerWin, iWindow, -1, SubUnitTypes.AllTypes, -1, "=", 87241, dPrevVal, False)
            End If

            If wwinfo.CFNotSet_IsComponentParts Then
                ' IsComponentParts also zeroes the screen charge, logged as 87242. If both
                ' overrides match, two identical zeroing entries are recorded.
                wwinfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pm, m_iPriceBookID))
                wwinfo.CFNotSet_IsComponentParts = False
            End If

            bCondition = wwinfo.CF_IsComponentParts
            If bCondition Then
                Dim dChargePerWin As Single = 0

                dPrevVal = dChargePerWin
                pm.SetPriceModValue("Non-Standard Screen Size", dChargePerWin)

                AddPricingHistory("Non-Standard Screen Size", dChargePerWin, iWindow, -1, SubUnitTypes.AllTypes, -1, "=", 87242, dPrevVal, False)
            End If

            ' Combo charge set: iCustomSizing 2 or, failing that, 4, with a nominal size other
            ' than Oversized and a visible Yes storm window combination answer.
            bCondition = wwinfo.iCustomSizing = 2 AndAlso _
                        wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCondition Then
                bCondition = bCondition AndAlso wwinfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(wwinfo.Q77_HardwareAccessories_StormWindowCombination)
            End If
            If Not bCondition Then
                bCondition = wwinfo.iCustomSizing = 4 AndAlso _
                        wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(wwinfo.Q77_HardwareAccessories_StormWindowCombination)
                End If
            End If
            If bCondition Then
                ' The pricing lookup answer becomes the subcategory, read without a visibility
                ' check. The lookup uses the fixed code string, the attribute "0", an empty
                ' modifier and the current price book.
                sSubCategory = wwinfo.QV16_Unit_PricingLookupAnswer
                sModifier = String.Empty
                sPLMLookupCode = "Combo - non standard size 2017"
                dCurValue = DataAccess.LookupPricingAttr(sPLMLookupCode, "0", sSubCategory, sModifier, m_iPriceBookID)

                dPrevVal = dCurValue

                ' Replaces the stored Non-Standard Combo Size outright with mode =, so any earlier
                ' combo value is discarded.
                pm.SetPriceModValue("Non-Standard Combo Size", dCurValue)

                AddPricingHistory("Non-Standard Combo Size", dCurValue, iWindow, -1, SubUnitTypes.AllTypes, -1, "=", 87243, dPrevVal, False)
            End If

            ' Combo charge add: iCustomSizing 3 or 4 with the same size and storm checks. Size 4
            ' matches both this rule and the previous one, so it stores the lookup value and then
            ' adds it again. With a lookup of 30, size 2 ends at 30, size 4 at 60, and size 3 at
            ' 30 plus whatever was already stored.
            bCondition = wwinfo.iCustomSizing = 3 AndAlso _
                        wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCondition Then
                bCondition = bCondition AndAlso wwinfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(wwinfo.Q77_HardwareAccessories_StormWindowCombination)
            End If
            If Not bCondition Then
                bCondition = wwinfo.iCustomSizing = 4 AndAlso _
                        wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(wwinfo.Q77_HardwareAccessories_StormWindowCombination)
                End If
            End If
            If bCondition Then
                sSubCategory = wwinfo.QV16_Unit_PricingLookupAnswer
                sModifier = String.Empty
                sPLMLookupCode = "Combo - non standard size 2017"
                dCurValue = DataAccess.LookupPricingAttr(sPLMLookupCode, "0", sSubCategory, sModifier, m_iPriceBookID)

                ' dPrevVal is the looked-up increment, taken before the stored value is added.
                dPrevVal = dCurValue
                dCurValue = dCurValue + pm.GetPriceModValue("Non-Standard Combo Size")

                pm.SetPriceModValue("Non-Standard Combo Size", dCurValue)

                AddPricingHistory("Non-Standard Combo Size", dCurValue, iWindow, -1, SubUnitTypes.AllTypes, -1, "+", 87244, dPrevVal, False)
            End If

            ' Non-Standard Size for pltVinyl48DBY is tried for iCustomSizing 2, then 4, then 3.
            ' Each branch requires a visible Even sash split, a visible model answer that is none
            ' of the three excluded models, a nominal size other than Oversized, IsCompleteUnit
            ' True, and IsPocketWindow, IsSashKit and IsVinyl all False.
            bCondition = wwinfo.iPType = ProductTypes.pltVinyl48DBY AndAlso wwinfo.iCustomSizing = 2 AndAlso _
                        wwinfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(wwinfo.D75_SashSplit)
            If bCondition Then
                ' Each model test also requires IsVisible, so a hidden model question makes the
                ' rule fail rather than pass. The three exclusions are checked one at a time, and
                ' the chain stops at the first that fails.
                bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
            End If
            If bCondition Then
                bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
            End If
            If bCondition Then
                bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
            End If
            If bCondition Then
                bCondition = bCondition AndAlso wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            End If
            If bCondition Then
                ' These four cached flags are shared with the later branches and with the
                ' pltVinyl96DBY rule. Only the first branch that reaches a condition calls
                ' CustomCondition for it.
                If wwinfo.CFNotSet_IsCompleteUnit Then
                    wwinfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsCompleteUnit = False
                End If
                bCondition = wwinfo.CF_IsCompleteUnit
            End If
            If bCondition Then
                If wwinfo.CFNotSet_IsPocketWindow Then
                    wwinfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsPocketWindow = False
                End If
                bCondition = Not wwinfo.CF_IsPocketWindow
            End If
            If bCondition Then
                If wwinfo.CFNotSet_IsSashKit Then
                    wwinfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsSashKit = False
                End If
                bCondition = Not wwinfo.CF_IsSashKit
            End If
            If bCondition Then
                If wwinfo.CFNotSet_IsVinyl Then
                    wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not wwinfo.CF_IsVinyl
            End If

            ' Fallback for iCustomSizing 4. The model exclusions are listed in a different order
            ' but test the same three names, so the outcome matches the 2 branch apart from the
            ' sizing value.
            If Not bCondition Then
                'Charge for a 4 panel unit CustomSizing
                bCondition = wwinfo.iPType = ProductTypes.pltVinyl48DBY AndAlso wwinfo.iCustomSizing = 4 AndAlso _
                       wwinfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(wwinfo.D75_SashSplit)
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsCompleteUnit Then
                        wwinfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = wwinfo.CF_IsCompleteUnit
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsPocketWindow Then
                        wwinfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsPocketWindow = False
                    End If
                    bCondition = Not wwinfo.CF_IsPocketWindow
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsSashKit Then
                        wwinfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsSashKit = False
                    End If
                    bCondition = Not wwinfo.CF_IsSashKit
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsVinyl Then
                        wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not wwinfo.CF_IsVinyl
                End If
            End If

            ' Last fallback, for iCustomSizing 3. Any other sizing value leaves bCondition False
            ' and skips the charge.
            If Not bCondition Then
                'Custom sizing for a vinyl 3 panel unit balcony
                bCondition = wwinfo.iPType = ProductTypes.pltVinyl48DBY AndAlso wwinfo.iCustomSizing = 3 AndAlso _
                       wwinfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(wwinfo.D75_SashSplit)
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsCompleteUnit Then
                        wwinfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = wwinfo.CF_IsCompleteUnit
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsPocketWindow Then
                        wwinfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsPocketWindow = False
                    End If
                    bCondition = Not wwinfo.CF_IsPocketWindow
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsSashKit Then
                        wwinfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsSashKit = False
                    End If
                    bCondition = Not wwinfo.CF_IsSashKit
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsVinyl Then
                        wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not wwinfo.CF_IsVinyl
                End If
            End If

            If bCondition Then
                ' ReturnNonStandardSizeCharge computes the increment, which is added to the stored
                ' Non-Standard Size with mode +. For example, a stored 12 and a charge of 8 give
                ' 20, with the history showing 20 and previous value 8.
                dCurValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(pm, m_iPriceBookID))
                dPrevVal = dCurValue
                dCurValue = dCurValue + pm.GetPriceModValue("Non-Standard Size")
                pm.SetPriceModValue("Non-Standard Size", dCurValue)
                AddPricingHistory("Non-Standard Size", dCurValue, iWindow, -1, SubUnitTypes.AllTypes, -1, "+", 87245, dPrevVal, False)
            End If

            ' Same three-branch rule for pltVinyl96DBY, logged as 87246 and adding to the same
            ' Non-Standard Size price mod. It is evaluated fresh, since bCondition is reassigned
            ' here.
            bCondition = wwinfo.iPType = ProductTypes.pltVinyl96DBY AndAlso wwinfo.iCustomSizing = 2 AndAlso _
                        wwinfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(wwinfo.D75_SashSplit)
            If bCondition Then
                bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
            End If
            If bCondition Then
                bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
            End If
            If bCondition Then
                bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
            End If
            If bCondition Then
                bCondition = bCondition AndAlso wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            End If
            If bCondition Then
                If wwinfo.CFNotSet_IsCompleteUnit Then
                    wwinfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsCompleteUnit = False
                End If
                bCondition = wwinfo.CF_IsCompleteUnit
            End If
            If bCondition Then
                If wwinfo.CFNotSet_IsPocketWindow Then
                    wwinfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsPocketWindow = False
                End If
                bCondition = Not wwinfo.CF_IsPocketWindow
            End If
            If bCondition Then
                If wwinfo.CFNotSet_IsSashKit Then
                    wwinfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsSashKit = False
                End If
                bCondition = Not wwinfo.CF_IsSashKit
            End If
            If bCondition Then
                If wwinfo.CFNotSet_IsVinyl Then
                    wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wwinfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not wwinfo.CF_IsVinyl
            End If

            ' Fallback for iCustomSizing 4 on pltVinyl96DBY, with the model exclusions reordered
            ' as in the 48DBY version.
            If Not bCondition Then
                'Charge for a 4 panel unit CustomSizing
                bCondition = wwinfo.iPType = ProductTypes.pltVinyl96DBY AndAlso wwinfo.iCustomSizing = 4 AndAlso _
                       wwinfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(wwinfo.D75_SashSplit)
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsCompleteUnit Then
                        wwinfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = wwinfo.CF_IsCompleteUnit
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsPocketWindow Then
                        wwinfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsPocketWindow = False
                    End If
                    bCondition = Not wwinfo.CF_IsPocketWindow
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsSashKit Then
                        wwinfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsSashKit = False
                    End If
                    bCondition = Not wwinfo.CF_IsSashKit
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsVinyl Then
                        wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not wwinfo.CF_IsVinyl
                End If

            End If

            ' Last fallback, for iCustomSizing 3 on pltVinyl96DBY.
            If Not bCondition Then
                'Custom sizing for a vinyl 3 panel unit balcony
                bCondition = wwinfo.iPType = ProductTypes.pltVinyl96DBY AndAlso wwinfo.iCustomSizing = 3 AndAlso _
                       wwinfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(wwinfo.D75_SashSplit)
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(wwinfo.Q35_Unit_Model)
                End If
                If bCondition Then
                    bCondition = bCondition AndAlso wwinfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                End If

                If bCondition Then
                    If wwinfo.CFNotSet_IsCompleteUnit Then
                        wwinfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bCondition = wwinfo.CF_IsCompleteUnit
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsPocketWindow Then
                        wwinfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsPocketWindow = False
                    End If
                    bCondition = Not wwinfo.CF_IsPocketWindow
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsSashKit Then
                        wwinfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsSashKit = False
                    End If
                    bCondition = Not wwinfo.CF_IsSashKit
                End If
                If bCondition Then
                    If wwinfo.CFNotSet_IsVinyl Then
                        wwinfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wwinfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not wwinfo.CF_IsVinyl
                End If
            End If

            If bCondition Then
                ' Adds the custom size charge for this product type in the same way the
                ' pltVinyl48DBY rule does, so the stored value accumulates rather than being
                ' replaced.
                dCurValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(pm, m_iPriceBookID))
                dPrevVal = dCurValue
                dCurValue = dCurValue + pm.GetPriceModValue("Non-Standard Size")
                pm.SetPriceModValue("Non-Standard Size", dCurValue)
                AddPricingHistory("Non-Standard Size", dCurValue, iWindow, -1, SubUnitTypes.AllTypes, -1, "+", 87246, dPrevVal, False)
            End If

        Next

    End Sub

#End Region 'PB-8 Vinyl Adjustments 

End Class
