' Walks each unit index from zero to iWindowCount minus one and decides which optional price mods
' that unit receives, using custom conditions and visible question answers read from its window
' info. Each mod is tested by one or more AND groups, and a later group guarded by the failed
' result acts as an OR alternative. A passing result fetches a price from a CustomValue script or
' from DataAccess.LookupPricingAttr, writes it into the unit's container from m_lUnitPriceMods,
' and records it through AddPricingHistory with the unit index. Condition answers are cached on
' the window info through paired CF and CFNotSet flags, so within this method each condition
' script runs at most once per unit however many rules consult it. The three Hardware rules add to
' the stored Hardware value, while every other mod overwrites its own named value.
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " GeneratedScript pricing functions "


    ''' <summary>
    ''' Applies the optional per-unit price mods for the current price book: astragal, seals,
    ''' strikes, venting sidelite, dentil shelf, folding hardware and sliding door hardware. Each
    ''' applied price is logged in the pricing history. Prices are System.Single, so added totals
    ''' carry single-precision rounding.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S103(ByVal iWindowCount As Int32, ByVal iMullCount As Int32, ByVal iWindowsetCount As Int32, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WeltaRia.PKLibrary.GeneratedScript_Pricing.WrapInfo_PB8, ByVal lWsInfos() As WeltaRia.PKLibrary.GeneratedScript_Pricing.WindowSetInfo_PB8, ByVal lMullInfos() As WeltaRia.PKLibrary.GeneratedScript_Pricing.MullInfo_PB8, ByVal lWinInfos() As WeltaRia.PKLibrary.GeneratedScript_Pricing.WindowInfo_PB8, ByVal lGaInfos() As WeltaRia.PKLibrary.GeneratedScript_Pricing.GrilleAppInfo_PB8, ByVal lGlassInfos()() As WeltaRia.PKLibrary.GeneratedScript_Pricing.GlassInfo_PB8, ByVal lSlabInfos()() As WeltaRia.PKLibrary.GeneratedScript_Pricing.SlabInfo_PB8, ByVal lWoodPanelInfos()() As WeltaRia.PKLibrary.GeneratedScript_Pricing.WoodPanelInfo_PB8)
        ' Holds the amount written to the container. In the "=" rules it is exactly the fetched
        ' price; in the Hardware rules it becomes the fetched price plus the Hardware value
        ' already stored for the unit.
        Dim dCurrentPrice As System.Single
        ' Keeps the fetched amount before any accumulation. It is reassigned right after every
        ' fetch, so each AddPricingHistory call receives the amount from its own rule and never
        ' one left over from an earlier rule or unit.
        Dim dSavedPrice As System.Single
        ' Reassigned at the start of every iteration from lWinInfos, so every condition and answer
        ' read below refers to the unit at the current index.
        Dim winInfo As WeltaRia.PKLibrary.GeneratedScript_Pricing.WindowInfo_PB8 = Nothing
        ' Only reassigned when a window set containing the current window is found, so it is not
        ' reset between units.
        Dim wsInfo As WeltaRia.PKLibrary.GeneratedScript_Pricing.WindowSetInfo_PB8 = Nothing
        ' Loaded each iteration from lGaInfos at the same index as winInfo.
        Dim performingGaInfo As WeltaRia.PKLibrary.GeneratedScript_Pricing.GrilleAppInfo_PB8 = Nothing
        ' The three filter strings are passed to DataAccess.LookupPricingAttr. Every lookup block
        ' assigns all three right before its call, so no filter value carries over from a previous
        ' rule or unit.
        Dim sFilter_Q16 As System.String
        Dim sFilter_Q19 As System.String
        Dim sFilter_nContains19 As System.String
        ' Single running result shared by all rules. Each rule's first group begins with an
        ' unconditional assignment, either from a cached condition or from an answer test, so a
        ' rule never starts from the previous rule's outcome. Only the alternative groups, guarded
        ' by If Not bConditionMet, depend on the failed result of the group before them.
        Dim bConditionMet As System.Boolean

        ' The container for the current unit. SetPriceModValue stores a named mod value on it, and
        ' GetPriceModValue reads one back, which only the Hardware rules do. Every CustomCondition
        ' and CustomValue parameter object is built around this container together with
        ' m_iPriceBookID.
        Dim unitMod As NonCS_Pricing.PriceModContainer
        ' Zero-based unit index. It selects the container, window info and grille info, and it is
        ' also passed as the unit argument of every AddPricingHistory call.
        Dim counter As Int32

        ' Each index selects its own price container, window info and grille info, so
        ' m_lUnitPriceMods, lWinInfos and lGaInfos each need at least iWindowCount entries. With
        ' iWindowCount at zero, nothing is priced.
        For counter = 0 To iWindowCount - 1

            ' Index i of m_lUnitPriceMods must describe the same unit as index i of lWinInfos,
            ' because conditions are read from one and prices are written to the other.
            unitMod = m_lUnitPriceMods(counter)
            winInfo = lWinInfos(counter)
            performingGaInfo = lGaInfos(counter)

            ' This stops at the first window set whose Windows contains this window.
            For wsCounter As Int32 = 0 To iWindowsetCount - 1
                ' Contains tests winInfo.oWindow against each set's Windows collection. When no
                ' set contains it, wsInfo keeps the set found for the previous unit, or Nothing
                ' for the first unit.
                If lWsInfos(wsCounter).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(wsCounter)
                    Exit For
                End If
            Next

            ' Each custom condition is asked for at most once per unit. The result is stored on
            ' winInfo, and the NotSet flag is cleared only after that store, so later blocks read
            ' the cached answer. Every copy of this pattern must store the value before clearing
            ' the flag.
            If winInfo.CFNotSet_IsExteriorDoor Then
                ' The parameter object pairs the unit's container with the price book. The answer
                ' stays cached on winInfo after this method returns, because nothing here sets a
                ' CFNotSet flag back to True.
                winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                winInfo.CFNotSet_IsExteriorDoor = False
            End If
            ' Example: for a unit that is not an exterior door, this sets False and skips the
            ' first group's remaining steps. The two alternative groups below re-read the same
            ' cached False without calling CustomCondition again, so no Astragal is set.
            bConditionMet = winInfo.CF_IsExteriorDoor

            ' The steps form one AND group, because each step runs only while bConditionMet is
            ' still true. Later custom conditions are never evaluated for a unit that has already
            ' failed. Reordering the steps changes which CustomCondition calls are made, not the
            ' outcome.
            If bConditionMet Then

                ' IsLooseSash is asked here only for exterior doors, since this step is reached
                ' only when the door test passed.
                If winInfo.CFNotSet_IsLooseSash Then
                    winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseSash = False
                End If
                bConditionMet = winInfo.CF_IsLooseSash

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                ' Not inverts only the local result. The cache keeps the un-negated IsVinyl
                ' answer, so every later rule can read it and negate it again.
                bConditionMet = Not (winInfo.CF_IsVinyl)

            End If

            ' An "If Not bConditionMet" block starts another AND group, so the groups combine as
            ' OR. Astragal applies to an exterior door that is a non-vinyl loose sash, a non-vinyl
            ' loose frame, or a VistaLuxe loose sash. The third group does not test vinyl.
            If Not bConditionMet Then

                ' IsExteriorDoor was already cached before the first group, so this check never
                ' calls CustomCondition and only reloads the cached answer into bConditionMet.
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' If the first group failed because the unit is not an exterior door, this resets
                ' the result to False and the loose frame and vinyl steps are skipped.
                bConditionMet = winInfo.CF_IsExteriorDoor

                If bConditionMet Then

                    If winInfo.CFNotSet_IsLooseFrame Then
                        ' IsLooseFrame is asked only for an exterior door that failed the first
                        ' group, that is, a vinyl unit or one that is not a loose sash. Example:
                        ' an exterior vinyl loose sash fails the first group on vinyl, is asked
                        ' IsLooseFrame here, and fails this group on vinyl again if it is a loose
                        ' frame.
                        winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bConditionMet = winInfo.CF_IsLooseFrame

                End If

                If bConditionMet Then

                    If winInfo.CFNotSet_IsVinyl Then
                        ' IsVinyl may already be cached from the first group, which asks it only
                        ' for exterior loose sashes. Otherwise it is asked here for the first
                        ' time.
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bConditionMet = Not (winInfo.CF_IsVinyl)

                End If

            End If

            If Not bConditionMet Then

                If winInfo.CFNotSet_IsExteriorDoor Then
                    ' Again only a cache read, since the door answer was stored before the first
                    ' group.
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bConditionMet = winInfo.CF_IsExteriorDoor

                If bConditionMet Then

                    If winInfo.CFNotSet_IsLooseSash Then
                        ' Every exterior door reaches the loose sash step of the first group, so
                        ' this answer is always cached here and no call is made.
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bConditionMet = winInfo.CF_IsLooseSash

                End If

                If bConditionMet Then

                    If winInfo.CFNotSet_IsVistaLuxe Then
                        ' IsVistaLuxe is first asked here only for an exterior loose sash that
                        ' failed both earlier groups, which means a vinyl one. Example: an
                        ' exterior vinyl loose sash that is VistaLuxe ends this group with True
                        ' and receives the Astragal price.
                        winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bConditionMet = winInfo.CF_IsVistaLuxe

                End If

            End If

            If bConditionMet Then

                ' The price comes from the custom value script named here, called with a parameter
                ' built from the same container and price book as the conditions.
                dCurrentPrice = CustomValue("ReturnAstragalOnlyPrice", New CustomPricingValueParam(unitMod, m_iPriceBookID))
                dSavedPrice = dCurrentPrice

                ' "=" replaces any earlier Astragal value for this unit. The history entry gets
                ' the unit index and -1 for the subunit fields.
                unitMod.SetPriceModValue("Astragal", dCurrentPrice)
                ' Each AddPricingHistory call in this method passes its own fixed number. The two
                ' Strikes calls pass different numbers even though they write the same mod name.
                AddPricingHistory("Astragal", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "=", 87399, dSavedPrice, False)

            End If

            ' Vinyl is tested first in this group. Because results are cached, the order only
            ' affects which conditions get evaluated.
            If winInfo.CFNotSet_IsVinyl Then
                ' This check is not nested under any test, so from here on IsVinyl is cached for
                ' every unit. Every later vinyl step in this method is only a cache read.
                winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                winInfo.CFNotSet_IsVinyl = False
            End If
            bConditionMet = Not (winInfo.CF_IsVinyl)

            If bConditionMet Then

                ' The door answer is always cached by now, so the seal rule calls no condition
                ' script except, at most, the vinyl test above.
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bConditionMet = winInfo.CF_IsExteriorDoor

            End If

            If bConditionMet Then

                ' The seal and the margin cover share one condition, so a unit gets either both or
                ' neither. The result does not depend on whether Astragal was set, because
                ' bConditionMet was recomputed from the vinyl test.
                dCurrentPrice = CustomValue("ReturnCenterClosureSealPrice", New CustomPricingValueParam(unitMod, m_iPriceBookID))
                dSavedPrice = dCurrentPrice

                unitMod.SetPriceModValue("Center Closure Seal", dCurrentPrice)
                AddPricingHistory("Center Closure Seal", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "=", 87400, dSavedPrice, False)

                ' dSavedPrice is refreshed after this second fetch, so the margin cover history
                ' entry logs its own price rather than the seal's.
                dCurrentPrice = CustomValue("ReturnAstragalMarginCoverPrice", New CustomPricingValueParam(unitMod, m_iPriceBookID))
                dSavedPrice = dCurrentPrice

                unitMod.SetPriceModValue("Astragal Margin Cover", dCurrentPrice)
                AddPricingHistory("Astragal Margin Cover", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "=", 87401, dSavedPrice, False)

            End If

            ' Each answer test also requires IsVisible, so a hidden question never matches even
            ' when an answer is stored.
            bConditionMet = winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            ' Any visible answer other than "No" passes. That answer is then used as the lookup
            ' filter below, so it decides the strike price.
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV165_HardwareAccessories_ApplyNewStrikesAnswer <> "No" AndAlso _
            IsVisible(winInfo.Q165_HardwareAccessories_ApplyNewStrikes)

            ' The answer tests come first, so the door, loose astragal and vinyl conditions are
            ' consulted only for units whose visible door hardware is Single Point Prep and whose
            ' visible strikes answer is something other than No.
            If bConditionMet Then

                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bConditionMet = winInfo.CF_IsExteriorDoor

            End If

            If bConditionMet Then

                ' No earlier rule asks IsLooseAstragal, so this is the first point where it can be
                ' evaluated for a unit.
                If winInfo.CFNotSet_IsLooseAstragal Then
                    winInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseAstragal = False
                End If
                bConditionMet = winInfo.CF_IsLooseAstragal

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                ' Only a cache read, since the seals rule stored the vinyl answer for every unit.
                bConditionMet = Not (winInfo.CF_IsVinyl)

            End If

            If bConditionMet Then

                ' The apply-new-strikes answer is the only answer filter here. The row is chosen
                ' by the fixed description and attribute "0".
                sFilter_Q16 = winInfo.QV165_HardwareAccessories_ApplyNewStrikesAnswer

                sFilter_Q19 = String.Empty
                sFilter_nContains19 = "Hardware - XD Astragal Strikes Sgl 2014"
                ' LookupPricingAttr receives the description text, the attribute, the two answer
                ' filters and the price book, in that order. Here the strikes answer is the only
                ' answer filter given a value.
                dCurrentPrice = DataAccess.LookupPricingAttr(sFilter_nContains19, "0", sFilter_Q16, sFilter_Q19, m_iPriceBookID)
                dSavedPrice = dCurrentPrice

                unitMod.SetPriceModValue("Strikes", dCurrentPrice)
                AddPricingHistory("Strikes", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "=", 87402, dSavedPrice, False)

            End If

            ' The single-point and multi-point strike groups require different door hardware
            ' answers, so at most one of them sets "Strikes" for a unit. Both write with "=".
            bConditionMet = winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV165_HardwareAccessories_ApplyNewStrikesAnswer <> "No" AndAlso _
            IsVisible(winInfo.Q165_HardwareAccessories_ApplyNewStrikes)

            If bConditionMet Then

                ' Only a cache read, because the door answer is stored for every unit before the
                ' astragal rule's first group.
                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bConditionMet = winInfo.CF_IsExteriorDoor

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsLooseAstragal Then
                    ' The single-point group requires a different door hardware answer, so a unit
                    ' reaching this step was never asked IsLooseAstragal there. This is where it
                    ' is evaluated for multi-point prep units.
                    winInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseAstragal = False
                End If
                bConditionMet = winInfo.CF_IsLooseAstragal

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                bConditionMet = Not (winInfo.CF_IsVinyl)

            End If

            ' In this alternative group, a multi-point lock with a two point flush bolt gets the
            ' same multi-point strike price.
            If Not bConditionMet Then

                ' This alternative also runs when the multi-point prep group failed for another
                ' reason, such as a vinyl unit. With the answer still Multi-Point Prep, the first
                ' test here fails at once and no condition is consulted.
                bConditionMet = winInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso _
                IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
                bConditionMet = bConditionMet AndAlso _
                winInfo.QV165_HardwareAccessories_ApplyNewStrikesAnswer <> "No" AndAlso _
                IsVisible(winInfo.Q165_HardwareAccessories_ApplyNewStrikes)

                If bConditionMet Then

                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsExteriorDoor

                End If

                If bConditionMet Then

                    If winInfo.CFNotSet_IsLooseAstragal Then
                        ' For a flush-bolt unit both strike groups above failed on their answer
                        ' tests, so IsLooseAstragal is first evaluated here.
                        winInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseAstragal = False
                    End If
                    bConditionMet = winInfo.CF_IsLooseAstragal

                End If

                If bConditionMet Then

                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bConditionMet = Not (winInfo.CF_IsVinyl)

                End If

            End If

            If bConditionMet Then

                sFilter_Q16 = winInfo.QV165_HardwareAccessories_ApplyNewStrikesAnswer

                sFilter_Q19 = String.Empty
                ' Same lookup shape as the single-point strikes, but the description text selects
                ' the multi-point row.
                sFilter_nContains19 = "Hardware - XD Astragal Strikes Mpt 2014"
                dCurrentPrice = DataAccess.LookupPricingAttr(sFilter_nContains19, "0", sFilter_Q16, sFilter_Q19, m_iPriceBookID)
                dSavedPrice = dCurrentPrice

                unitMod.SetPriceModValue("Strikes", dCurrentPrice)
                AddPricingHistory("Strikes", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "=", 87403, dSavedPrice, False)

            End If

            ' The venting sidelite rule starts fresh with the left-hinge answer. Because of the
            ' visibility test, an answer kept on a hidden sidelite question never prices a venting
            ' sidelite.
            bConditionMet = winInfo.QV2_Unit_SideliteOperationAnswer = "Venting - Hinge Left" AndAlso _
            IsVisible(winInfo.Q2_Unit_SideliteOperation)

            If bConditionMet Then

                If winInfo.CFNotSet_IsExteriorDoor Then
                    winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsExteriorDoor = False
                End If
                bConditionMet = winInfo.CF_IsExteriorDoor

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                bConditionMet = Not (winInfo.CF_IsVinyl)

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsVistaLuxe Then
                    ' IsVistaLuxe may already be cached from the astragal rule. Otherwise it is
                    ' first asked here, and only for non-vinyl exterior doors with a left-hinge
                    ' venting answer.
                    winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsVistaLuxe = False
                End If
                ' The astragal rule requires VistaLuxe in its third group, while this step
                ' excludes it, so both read the same cached answer to opposite effect.
                bConditionMet = Not (winInfo.CF_IsVistaLuxe)

            End If

            ' The venting sidelite price applies to an exterior, non-vinyl, non-VistaLuxe door
            ' whose sidelite vents hinged left or right. This group repeats the checks for the
            ' right-hinge answer.
            If Not bConditionMet Then

                ' This also runs when the left-hinge group failed on a condition. The answer is
                ' then Venting - Hinge Left, so this test fails immediately and nothing more is
                ' asked.
                bConditionMet = winInfo.QV2_Unit_SideliteOperationAnswer = "Venting - Hinge Right" AndAlso _
                IsVisible(winInfo.Q2_Unit_SideliteOperation)

                If bConditionMet Then

                    If winInfo.CFNotSet_IsExteriorDoor Then
                        winInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsExteriorDoor

                End If

                If bConditionMet Then

                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bConditionMet = Not (winInfo.CF_IsVinyl)

                End If

                If bConditionMet Then

                    If winInfo.CFNotSet_IsVistaLuxe Then
                        winInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bConditionMet = Not (winInfo.CF_IsVistaLuxe)

                End If

            End If

            ' Example: a non-vinyl exterior door whose sidelite is Venting - Hinge Right fails the
            ' left-hinge test, passes every step of the alternative when it is not VistaLuxe, and
            ' gets the venting sidelite price.
            If bConditionMet Then

                dCurrentPrice = CustomValue("ReturnVentingSidelitePrice", New CustomPricingValueParam(unitMod, m_iPriceBookID))
                dSavedPrice = dCurrentPrice

                unitMod.SetPriceModValue("Venting Sidelite", dCurrentPrice)
                AddPricingHistory("Venting Sidelite", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "=", 87404, dSavedPrice, False)

            End If

            ' The dentil shelf depends only on a visible "Fiberglass" sash material answer. No
            ' custom condition is involved.
            bConditionMet = winInfo.QV28_Unit_SashMaterialAnswer = "Fiberglass" AndAlso _
            IsVisible(winInfo.Q28_Unit_SashMaterial)

            If bConditionMet Then

                ' No lookup filter is involved. The dentil price comes wholly from the custom
                ' value script for this unit.
                dCurrentPrice = CustomValue("ReturnDentilShelfPrice", New CustomPricingValueParam(unitMod, m_iPriceBookID))
                dSavedPrice = dCurrentPrice

                unitMod.SetPriceModValue("Dentil Shelf", dCurrentPrice)
                AddPricingHistory("Dentil Shelf", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "=", 87405, dSavedPrice, False)

            End If

            ' IsCompleteUnit is asked for every unit here, because this check is not nested under
            ' any other test.
            If winInfo.CFNotSet_IsCompleteUnit Then
                winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                winInfo.CFNotSet_IsCompleteUnit = False
            End If
            bConditionMet = winInfo.CF_IsCompleteUnit

            If bConditionMet Then

                ' In this first group IsFoldingDoor is asked only for complete units.
                If winInfo.CFNotSet_IsFoldingDoor Then
                    winInfo.CF_IsFoldingDoor = CustomCondition("IsFoldingDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsFoldingDoor = False
                End If
                bConditionMet = winInfo.CF_IsFoldingDoor

            End If

            ' Folding door hardware applies to a folding door that is either a complete unit or a
            ' loose sash. This group reuses the folding door result cached above.
            If Not bConditionMet Then

                ' For a complete unit this is a cache read. For any other unit it is first asked
                ' here. Example: a folding door loose sash that is not a complete unit fails the
                ' first group, is asked IsFoldingDoor here and then IsLooseSash, and gets the
                ' folding door hardware price.
                If winInfo.CFNotSet_IsFoldingDoor Then
                    winInfo.CF_IsFoldingDoor = CustomCondition("IsFoldingDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsFoldingDoor = False
                End If
                bConditionMet = winInfo.CF_IsFoldingDoor

                If bConditionMet Then

                    If winInfo.CFNotSet_IsLooseSash Then
                        ' IsLooseSash may already be cached from the astragal rule for exterior
                        ' doors. Otherwise it is asked here.
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bConditionMet = winInfo.CF_IsLooseSash

                End If

            End If

            If bConditionMet Then

                dCurrentPrice = CustomValue("ReturnFoldingDoorHardwarePrice", New CustomPricingValueParam(unitMod, m_iPriceBookID))
                dSavedPrice = dCurrentPrice

                unitMod.SetPriceModValue("Folding Door Hardware", dCurrentPrice)
                AddPricingHistory("Folding Door Hardware", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "=", 87406, dSavedPrice, False)

            End If

            ' The complete unit answer was stored by the folding door rule, so this is always a
            ' cache read.
            If winInfo.CFNotSet_IsCompleteUnit Then
                winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                winInfo.CFNotSet_IsCompleteUnit = False
            End If
            bConditionMet = winInfo.CF_IsCompleteUnit

            If bConditionMet Then

                ' In this first group IsFoldingWindow is asked only for complete units.
                If winInfo.CFNotSet_IsFoldingWindow Then
                    winInfo.CF_IsFoldingWindow = CustomCondition("IsFoldingWindow", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsFoldingWindow = False
                End If
                bConditionMet = winInfo.CF_IsFoldingWindow

            End If

            ' The same rule applies to folding windows: a complete unit or a loose sash.
            If Not bConditionMet Then

                ' For a unit that is not complete, IsFoldingWindow is first asked here.
                If winInfo.CFNotSet_IsFoldingWindow Then
                    winInfo.CF_IsFoldingWindow = CustomCondition("IsFoldingWindow", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsFoldingWindow = False
                End If
                bConditionMet = winInfo.CF_IsFoldingWindow

                If bConditionMet Then

                    If winInfo.CFNotSet_IsLooseSash Then
                        winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseSash = False
                    End If
                    bConditionMet = winInfo.CF_IsLooseSash

                End If

            End If

            If bConditionMet Then

                ' The price comes from the same custom value script as the folding door hardware,
                ' but it is stored and logged under the separate name Folding Window Hardware.
                dCurrentPrice = CustomValue("ReturnFoldingDoorHardwarePrice", New CustomPricingValueParam(unitMod, m_iPriceBookID))
                dSavedPrice = dCurrentPrice

                unitMod.SetPriceModValue("Folding Window Hardware", dCurrentPrice)
                AddPricingHistory("Folding Window Hardware", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "=", 87407, dSavedPrice, False)

            End If

            ' Every "<>" test is paired with IsVisible. If the door hardware or hardware colour
            ' question is hidden, the whole group fails instead of passing as "not excluded". The
            ' hardware price therefore needs both questions visible.
            bConditionMet = winInfo.iSeriesID <> 29 AndAlso _
            winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Prep" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            ' Each further step is joined with AndAlso, so once a test fails, the remaining answer
            ' comparisons and IsVisible calls are skipped. Series 29 is excluded by all three
            ' hardware groups.
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Lock w/ Guts Only" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Prep" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Lock w/ Guts Only" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            ' A "Guts Only" hardware colour rules out this price whatever the door hardware answer
            ' is.
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV107_HardwareAccessories_HardwareColorAnswer <> "Guts Only" AndAlso _
            IsVisible(winInfo.Q107_HardwareAccessories_HardwareColor)

            ' The answer exclusions are checked before any custom condition. Units with an
            ' excluded series or hardware answer never call the component parts, sliding door or
            ' width scripts in this group.
            If bConditionMet Then

                If winInfo.CFNotSet_IsComponentPartsHardware Then
                    winInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                ' Not turns the answer into an exclusion, so units with component parts hardware
                ' fail here.
                bConditionMet = Not (winInfo.CF_IsComponentPartsHardware)

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                ' Units that are sill-only component parts are likewise excluded.
                bConditionMet = Not (winInfo.CF_IsComponentPartsSillOnly)

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsSlidingDoor Then
                    winInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' IsSlidingDoor is asked only after both component parts exclusions pass.
                bConditionMet = winInfo.CF_IsSlidingDoor

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsTwoWide Then
                    winInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsTwoWide = False
                End If
                ' IsTwoWide is asked only for sliding doors that passed every exclusion.
                bConditionMet = winInfo.CF_IsTwoWide

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                bConditionMet = Not (winInfo.CF_IsVinyl)

            End If

            If Not bConditionMet Then

                ' This group differs from the one above in two ways: it also excludes "C Handle
                ' Single Point Lock w/ Guts Only", and it requires a three-wide unit instead of a
                ' two-wide one. Both groups use the attribute "1780" lookup.
                bConditionMet = winInfo.iSeriesID <> 29 AndAlso _
                winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Lock w/ Guts Only" AndAlso _
                IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
                bConditionMet = bConditionMet AndAlso _
                winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Prep" AndAlso _
                IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
                bConditionMet = bConditionMet AndAlso _
                winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Lock w/ Guts Only" AndAlso _
                IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
                bConditionMet = bConditionMet AndAlso _
                winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "C Handle Single Point Lock w/ Guts Only" AndAlso _
                IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
                bConditionMet = bConditionMet AndAlso _
                winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Prep" AndAlso _
                IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
                bConditionMet = bConditionMet AndAlso _
                winInfo.QV107_HardwareAccessories_HardwareColorAnswer <> "Guts Only" AndAlso _
                IsVisible(winInfo.Q107_HardwareAccessories_HardwareColor)

                ' These answer tests include all of the two-wide group's tests, so any unit
                ' passing them also passed that group's tests. Its component parts, sill-only and
                ' sliding door answers are therefore already cached, and only IsThreeWide can call
                ' CustomCondition in this group.
                If bConditionMet Then

                    If winInfo.CFNotSet_IsComponentPartsHardware Then
                        winInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bConditionMet = Not (winInfo.CF_IsComponentPartsHardware)

                End If

                If bConditionMet Then

                    If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                        winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bConditionMet = Not (winInfo.CF_IsComponentPartsSillOnly)

                End If

                If bConditionMet Then

                    If winInfo.CFNotSet_IsSlidingDoor Then
                        winInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bConditionMet = winInfo.CF_IsSlidingDoor

                End If

                If bConditionMet Then

                    ' No other rule asks IsThreeWide.
                    If winInfo.CFNotSet_IsThreeWide Then
                        winInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsThreeWide = False
                    End If
                    bConditionMet = winInfo.CF_IsThreeWide

                End If

                If bConditionMet Then

                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    bConditionMet = Not (winInfo.CF_IsVinyl)

                End If

            End If

            If bConditionMet Then

                ' The door hardware answer and hardware colour select the row under attribute
                ' "1780", and the description filter is left empty.
                sFilter_Q16 = winInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                sFilter_Q19 = winInfo.QV107_HardwareAccessories_HardwareColorAnswer

                sFilter_nContains19 = String.Empty
                dCurrentPrice = DataAccess.LookupPricingAttr(sFilter_nContains19, "1780", sFilter_Q16, sFilter_Q19, m_iPriceBookID)
                dSavedPrice = dCurrentPrice

                ' The looked-up amount is added to whatever "Hardware" already holds instead of
                ' replacing it. If both the two- or three-wide block and the four-wide block pass
                ' for a unit, their prices stack. For example, with Hardware at 40 and a lookup of
                ' 25, Hardware becomes 65.
                dCurrentPrice += unitMod.GetPriceModValue("Hardware")
                unitMod.SetPriceModValue("Hardware", dCurrentPrice)
                ' A "+" entry records the running total (65 in the example) as the price and the
                ' looked-up increment (25) as the saved price. In the "=" entries both values are
                ' the same.
                AddPricingHistory("Hardware", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "+", 87409, dSavedPrice, False)

            End If

            ' The four-wide rule begins with a fresh assignment instead of being an alternative,
            ' so it is evaluated for every unit whatever the outcome of the two- and three-wide
            ' rule.
            bConditionMet = winInfo.iSeriesID <> 29 AndAlso _
            winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Prep" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Multi-Point Lock w/ Guts Only" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Prep" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "Single Point Lock w/ Guts Only" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV112_HardwareAccessories_DoorHardwareAnswer <> "C Handle Single Point Lock w/ Guts Only" AndAlso _
            IsVisible(winInfo.Q112_HardwareAccessories_DoorHardware)
            bConditionMet = bConditionMet AndAlso _
            winInfo.QV107_HardwareAccessories_HardwareColorAnswer <> "Guts Only" AndAlso _
            IsVisible(winInfo.Q107_HardwareAccessories_HardwareColor)

            If bConditionMet Then

                ' Because these exclusions include all of the two-wide group's, a unit passing
                ' them already has its component parts answers cached, so these steps make no
                ' calls.
                If winInfo.CFNotSet_IsComponentPartsHardware Then
                    winInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                bConditionMet = Not (winInfo.CF_IsComponentPartsHardware)

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsComponentPartsSillOnly Then
                    winInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bConditionMet = Not (winInfo.CF_IsComponentPartsSillOnly)

            End If

            ' The four-wide group has the same exclusions as the three-wide group, including the C
            ' Handle answer, and has no alternative group.
            If bConditionMet Then

                If winInfo.CFNotSet_IsFourWide Then
                    winInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsFourWide = False
                End If
                ' IsFourWide is tested before IsSlidingDoor here, the reverse of the other
                ' hardware groups. The sliding door answer is already cached for any unit that
                ' reaches it, so only IsFourWide can call CustomCondition.
                bConditionMet = winInfo.CF_IsFourWide

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsSlidingDoor Then
                    winInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsSlidingDoor = False
                End If
                bConditionMet = winInfo.CF_IsSlidingDoor

            End If

            If bConditionMet Then

                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(unitMod, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                bConditionMet = Not (winInfo.CF_IsVinyl)

            End If

            If bConditionMet Then

                sFilter_Q16 = winInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                sFilter_Q19 = winInfo.QV107_HardwareAccessories_HardwareColorAnswer

                sFilter_nContains19 = String.Empty
                ' This is the same lookup as above but under attribute "1781", and it is reached
                ' only for four-wide sliding doors.
                dCurrentPrice = DataAccess.LookupPricingAttr(sFilter_nContains19, "1781", sFilter_Q16, sFilter_Q19, m_iPriceBookID)
                dSavedPrice = dCurrentPrice

                ' Example continuing the stacking case: with Hardware at 65 after the two- or
                ' three-wide addition and a lookup of 30, the new total is 95, and the history
                ' entry logs 95 as the price with 30 as the saved price.
                dCurrentPrice += unitMod.GetPriceModValue("Hardware")
                unitMod.SetPriceModValue("Hardware", dCurrentPrice)
                AddPricingHistory("Hardware", dCurrentPrice, counter, -1, CType(-1, SubUnitTypes), -1, "+", 87410, dSavedPrice, False)

            End If

        Next

    End Sub

#End Region

End Class
