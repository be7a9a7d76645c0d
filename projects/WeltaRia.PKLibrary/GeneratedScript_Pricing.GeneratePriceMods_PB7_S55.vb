' Adjusts the running "Base Price" of each window's price-mod container by running a fixed
' sequence of numbered pricing rules for the current price book. For each window index it takes
' that window's container, info record and grille info by the same index, then checks each rule
' against answered questions and against named custom conditions. Each custom condition is
' computed at most once per window and cached on the window info, so later rules reuse it. A rule
' that passes reads a value from a pricing table or a dimensional lookup, then adds it to,
' subtracts it from or multiplies the current base price, writes the result back and logs the
' step. Each rule reads the base price left by the rules before it, so the order of the regions
' decides the final price.
Imports System.Math

Imports WeltaRia
Imports WeltaRia.Data
Imports ZALDETIA.Viewers.Graphics


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ' This method generates pricing for PB 7 (Layer 85000s), Series 55.
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S55(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
                                    ByVal oWrap As AVSAWrapping, _
                                    ByVal wrapProps As WrapInfo_PB7, _
                                    ByVal lWsInfos() As WindowSetInfo_PB7, _
                                    ByVal lMullInfos() As MullInfo_PB7, _
                                    ByVal lWinInfos() As WindowInfo_PB7, _
                                    ByVal lGaInfos() As GrilleAppInfo_PB7, _
                                    ByVal lGlassInfos()() As GlassInfo_PB7, _
                                    ByVal lSlabInfos()() As SlabInfo_PB7, _
                                    ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' Local variable(s).
        Dim winfo As WindowInfo_PB7
        Dim gainfo As GrilleAppInfo_PB7
        ' Starts as Nothing and is set only when a window set containing the current window is
        ' found. It is not reset for each window, so for a window that no set contains it keeps
        ' the set found for an earlier window, or stays Nothing if none has been found yet.
        Dim wsinfo As WindowSetInfo_PB7 = Nothing
        ' Holds the named price values for the current window; every rule in this method reads and
        ' writes its "Base Price" entry.
        Dim priceMod As PriceModContainer
        ' First lookup key for the Beige rules, filled from the window's nominal size answer.
        Dim sWinWidth As String
        ' Second key passed to LookupPricingAttr. The Beige rules fill it with the window's iPType
        ' converted to text, and the radius rule fills it with String.Empty.
        Dim sMullLen As String
        ' Name of the pricing table, passed as the first argument to LookupPricingAttr.
        Dim sLookUpDimType As String
        ' First lookup key for the radius multiplier, taken from the window's pricing lookup
        ' answer instead of its nominal size.
        Dim sPricingAttrTag As String
        ' Holds the raw table value first and is then overwritten with the new base price, so
        ' after the calculate step it no longer holds the lookup result.
        Dim fltLookUpVal As Single
        ' Keeps the raw lookup value from before the calculation, so AddPricingHistory can log the
        ' amount or factor that was applied next to the price it produced.
        Dim fltBasePrice As Single
        ' Reused by every rule, and each rule sets it afresh from its first test. A result from an
        ' earlier rule therefore never carries into the next rule.
        Dim bApply As Boolean

        ' Loop through each window.
        For iWindowIndex As Integer = 0 To (iWindowCount - 1)
            ' The price-mod list, window infos and grille infos are all read at the loop index, so
            ' each must hold at least iWindowCount entries in the same window order. With
            ' iWindowCount of zero the body never runs and no price is changed.
            priceMod = m_lUnitPriceMods(iWindowIndex)
            winfo = lWinInfos(iWindowIndex)
            gainfo = lGaInfos(iWindowIndex)

            ' Locate the window set associated with the window.
            For iMullSetCounter As Integer = 0 To (iWindowsetCount - 1)
                ' Linear search by object containment. The first set whose Windows collection
                ' holds this window wins and Exit For stops the search, so a window listed in two
                ' sets is matched to the one with the lower index.
                If (lWsInfos(iMullSetCounter).windowSet.Windows.Contains(winfo.oWindow) = True) Then
                    wsinfo = lWsInfos(iMullSetCounter)
                    Exit For
                End If
            Next

#Region "85136 - Beige Vinyl Add - Latitude"
            ' AndAlso short-circuits, so IsVisible runs only when the answer test passes. The
            ' model answer must differ from "Replacement" and the model question must be visible,
            ' so a hidden question blocks the rule whatever answer it stores.
            bApply = (winfo.QV35_Unit_ModelAnswer <> "Replacement") AndAlso (IsVisible(winfo.Q35_Unit_Model) = True)
            ' The exterior colour answer must equal "Beige" and its question must be visible; a
            ' False from the line above skips both tests.
            bApply = bApply AndAlso (winfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso (IsVisible(winfo.Q74_SpeciesFinishColor_ExteriorColor) = True)
            If (bApply = True) Then
                ' The CFNotSet flag marks that IsSingleHung has no cached result yet. In that case
                ' CustomCondition runs, the result goes into CF_IsSingleHung and the flag is
                ' cleared, and every later check of the same condition for this window reuses the
                ' stored value.
                If (winfo.CFNotSet_IsSingleHung = True) Then
                    ' The condition receives this window's price-mod container and the current
                    ' price book ID, so its result can depend on both.
                    winfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsSingleHung = False
                End If
                ' The chain continues only while bApply stays True. Conditions after the first
                ' failure are neither evaluated nor cached by this rule and are left for a later
                ' rule to compute.
                bApply = winfo.CF_IsSingleHung
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                    winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' Negated test: this rule applies only when the window is not a standard round
                ' top.
                bApply = (winfo.CF_IsStandardRoundTop = False)
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                    winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                ' Unlike the round-top test above, IsStandardVinylSegHead must be True.
                bApply = winfo.CF_IsStandardVinylSegHead
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsLatitude = True) Then
                    winfo.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsLatitude = False
                End If
                bApply = winfo.CF_IsLatitude
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsLooseFrameOrSash = True) Then
                    winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Requires IsLooseFrameOrSash to be False, so loose frame or sash units get no add
                ' from this rule.
                bApply = (winfo.CF_IsLooseFrameOrSash = False)
            End If
            If (bApply = True) Then

                ' Drill down to variable(s) used in formula.
                sWinWidth = winfo.QV17_Unit_NominalSizeAnswer
                ' The iPType value is converted with CStr and used as the second table key.
                sMullLen = CStr(winfo.iPType)
                sLookUpDimType = "Beige Vinyl Add - Latitude DH-SH-SL"

                ' Assign intermediate calculated values to local script variable(s).
                fltLookUpVal = DataAccess.LookupPricingAttr(sLookUpDimType, "0", sWinWidth, sMullLen, m_iPriceBookID)
                fltBasePrice = fltLookUpVal

                ' Calculate.
                fltLookUpVal = fltLookUpVal + priceMod.GetPriceModValue("Base Price")

                ' Assign result to a pricemod(XpertQuestion question label) and optionally, to local script variable(s).
                priceMod.SetPriceModValue("Base Price", fltLookUpVal)

                ' Add to pricing history if the result was calculated and added to the pricemod successfully.
                AddPricingHistory("Base Price", fltLookUpVal, iWindowIndex, -1, -1, -1, "+", 85136, fltBasePrice, False)
            End If
#End Region

#Region "85137 - Beige Vinyl Add - Windquest Impact"
            ' The gate is the same model and colour test as rule 85136. A window that also meets
            ' both rules' custom conditions gets both adds stacked onto the base price.
            bApply = (winfo.QV35_Unit_ModelAnswer <> "Replacement") AndAlso (IsVisible(winfo.Q35_Unit_Model) = True)
            bApply = bApply AndAlso (winfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso (IsVisible(winfo.Q74_SpeciesFinishColor_ExteriorColor) = True)
            If (bApply = True) Then
                If (winfo.CFNotSet_IsSingleHung = True) Then
                    winfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsSingleHung = False
                End If
                bApply = winfo.CF_IsSingleHung
            End If
            If (bApply = True) Then
                ' IsImpact must be True here. Rules 85139 and 85142 require it to be False, and
                ' all of them read the same cached value, so for one window the impact and
                ' non-impact Windquest rules never both pass.
                If (winfo.CFNotSet_IsImpact = True) Then
                    winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsImpact = False
                End If
                bApply = winfo.CF_IsImpact
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                    winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardRoundTop = False
                End If
                bApply = (winfo.CF_IsStandardRoundTop = False)
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                    winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bApply = winfo.CF_IsStandardVinylSegHead
            End If
            If (bApply = True) Then
                ' IsWindquest is reached only after the round-top and segment-head checks pass.
                ' For a window that failed earlier it may still be uncached, and the next rule
                ' that gets this far computes it.
                If (winfo.CFNotSet_IsWindquest = True) Then
                    winfo.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsWindquest = False
                End If
                bApply = winfo.CF_IsWindquest
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsLooseFrameOrSash = True) Then
                    winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApply = (winfo.CF_IsLooseFrameOrSash = False)
            End If
            If (bApply = True) Then

                ' Drill down to variable(s) used in formula.
                sWinWidth = winfo.QV17_Unit_NominalSizeAnswer
                sMullLen = CStr(winfo.iPType)
                sLookUpDimType = "Beige Vinyl Add - Windquest Impact DH-SH-SL"

                ' Assign intermediate calculated values to local script variable(s).
                fltLookUpVal = DataAccess.LookupPricingAttr(sLookUpDimType, "0", sWinWidth, sMullLen, m_iPriceBookID)
                fltBasePrice = fltLookUpVal

                ' Calculate.
                fltLookUpVal = fltLookUpVal + priceMod.GetPriceModValue("Base Price")

                ' Assign result to a pricemod(XpertQuestion question label) and optionally, to local script variable(s).
                priceMod.SetPriceModValue("Base Price", fltLookUpVal)

                ' Add to pricing history if the result was calculated and added to the pricemod successfully.
                AddPricingHistory("Base Price", fltLookUpVal, iWindowIndex, -1, -1, -1, "+", 85137, fltBasePrice, False)
            End If
#End Region

#Region "85138 - Radius Multiplier - Vinyl DH"
            ' Group 1: complete single hung unit.
            If (winfo.CFNotSet_IsCompleteUnit = True) Then
                winfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                winfo.CFNotSet_IsCompleteUnit = False
            End If
            ' The radius multiplier tries four alternative condition groups joined as an OR. Each
            ' later group runs only while bApply is still False, so the first group that passes
            ' decides, and a window that fails all four keeps its price. Group 1 sets bApply
            ' directly from IsCompleteUnit and ignores any result left by the Beige rules.
            bApply = winfo.CF_IsCompleteUnit
            If (bApply = True) Then
                If (winfo.CFNotSet_IsSingleHung = True) Then
                    winfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsSingleHung = False
                End If
                ' Group 1 needs a complete unit that is single hung, not a standard round top, a
                ' standard segment head and vinyl.
                bApply = winfo.CF_IsSingleHung
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                    winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardRoundTop = False
                End If
                bApply = (winfo.CF_IsStandardRoundTop = False)
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                    winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bApply = winfo.CF_IsStandardVinylSegHead
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsVinyl = True) Then
                    winfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsVinyl = False
                End If
                ' Group 1 ends with the vinyl test. A False here falls through to group 2.
                bApply = winfo.CF_IsVinyl
            End If

            ' Group 2: complete single hung studio unit of standard size.
            If (bApply = False) Then
                ' Reached only when group 1 failed. Group 1 always evaluates IsCompleteUnit first,
                ' so its cached value is already set and CustomCondition is not called again.
                If (winfo.CFNotSet_IsCompleteUnit = True) Then
                    winfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsCompleteUnit = False
                End If
                bApply = winfo.CF_IsCompleteUnit
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsCustomSizeUnit = True) Then
                        winfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' Group 2 excludes custom-size units and requires IsSingleHungStudio instead
                    ' of IsSingleHung. A unit that failed group 1 for not being single hung can
                    ' therefore still pass here.
                    bApply = (winfo.CF_IsCustomSizeUnit = False)
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsSingleHungStudio = True) Then
                        winfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bApply = winfo.CF_IsSingleHungStudio
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApply = (winfo.CF_IsStandardRoundTop = False)
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                        winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardVinylSegHead = False
                    End If
                    ' The round-top, segment-head and vinyl tests reuse the values cached by group
                    ' 1 wherever group 1 got that far.
                    bApply = winfo.CF_IsStandardVinylSegHead
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsVinyl = True) Then
                        winfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsVinyl = False
                    End If
                    bApply = winfo.CF_IsVinyl
                End If
            End If

            ' Group 3: casement / awning picture unit.
            If (bApply = False) Then
                ' Group 3 opens with IsCasementAwningPicture, whose cache may still be unset, in
                ' which case CustomCondition runs now. It then repeats the complete-unit, non
                ' custom size, round-top, segment-head and vinyl checks.
                If (winfo.CFNotSet_IsCasementAwningPicture = True) Then
                    winfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bApply = winfo.CF_IsCasementAwningPicture
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsCompleteUnit = True) Then
                        winfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsCompleteUnit = False
                    End If
                    ' Group 3 needs a complete unit, so an incomplete casement or awning picture
                    ' unit fails here and falls through to group 4.
                    bApply = winfo.CF_IsCompleteUnit
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsCustomSizeUnit = True) Then
                        winfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bApply = (winfo.CF_IsCustomSizeUnit = False)
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApply = (winfo.CF_IsStandardRoundTop = False)
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                        winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardVinylSegHead = False
                    End If
                    bApply = winfo.CF_IsStandardVinylSegHead
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsVinyl = True) Then
                        winfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsVinyl = False
                    End If
                    bApply = winfo.CF_IsVinyl
                End If
            End If

            ' Group 4: casement / awning transom unit.
            If (bApply = False) Then
                ' Group 4 mirrors group 3 with IsCasementAwningTransom as its first condition. It
                ' is the last alternative, so if it fails bApply stays False and this region
                ' leaves the price unchanged.
                If (winfo.CFNotSet_IsCasementAwningTransom = True) Then
                    winfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bApply = winfo.CF_IsCasementAwningTransom
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsCompleteUnit = True) Then
                        winfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bApply = winfo.CF_IsCompleteUnit
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsCustomSizeUnit = True) Then
                        winfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bApply = (winfo.CF_IsCustomSizeUnit = False)
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                        winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bApply = (winfo.CF_IsStandardRoundTop = False)
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                        winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsStandardVinylSegHead = False
                    End If
                    bApply = winfo.CF_IsStandardVinylSegHead
                End If
                If (bApply = True) Then
                    If (winfo.CFNotSet_IsVinyl = True) Then
                        winfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                        winfo.CFNotSet_IsVinyl = False
                    End If
                    bApply = winfo.CF_IsVinyl
                End If
            End If
            ' A True value here means one group passed, and the groups after it were not
            ' evaluated.
            If (bApply = True) Then

                ' Drill down to variable(s) used in formula.
                sPricingAttrTag = winfo.QV16_Unit_PricingLookupAnswer
                ' The radius table is read with an empty second key, unlike the Beige tables,
                ' which use the iPType text.
                sMullLen = String.Empty
                sLookUpDimType = "Radius Multiplier - Vinyl DH"

                ' Factor is passed to the lookup method, so multiply the calculated 
                ' result by the factor.
                fltLookUpVal = DataAccess.LookupPricingAttr(sLookUpDimType, "0", sPricingAttrTag, sMullLen, m_iPriceBookID)
                fltBasePrice = fltLookUpVal

                ' Worked example: a base price of 215 with a factor of 1.25 becomes 268.75. Adds
                ' from rules 85136 and 85137 sit inside the scaled total, but rule 85139 and the
                ' deductions below do not. A factor of 0 would set the base price to 0.
                fltLookUpVal = (fltLookUpVal * priceMod.GetPriceModValue("Base Price"))

                ' Assign result to a pricemod(XpertQuestion question label) and optionally, to local script variable(s).
                priceMod.SetPriceModValue("Base Price", fltLookUpVal)

                ' Add to pricing history if the result was calculated and added to the pricemod successfully.
                AddPricingHistory("Base Price", fltLookUpVal, iWindowIndex, -1, -1, -1, "x", 85138, fltBasePrice, False)
            End If
#End Region

#Region "85139 - Beige Vinyl Add - Windquest Non Impact"
            ' Uses the same model and colour gate as the other Beige rules. It runs after the
            ' multiplier, so its amount is added unscaled.
            bApply = (winfo.QV35_Unit_ModelAnswer <> "Replacement") AndAlso (IsVisible(winfo.Q35_Unit_Model) = True)
            bApply = bApply AndAlso (winfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso (IsVisible(winfo.Q74_SpeciesFinishColor_ExteriorColor) = True)
            If (bApply = True) Then
                If (winfo.CFNotSet_IsSingleHung = True) Then
                    winfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsSingleHung = False
                End If
                bApply = winfo.CF_IsSingleHung
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsImpact = True) Then
                    winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsImpact = False
                End If
                ' Non-impact variant: the cached IsImpact must be False.
                bApply = (winfo.CF_IsImpact = False)
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                    winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardRoundTop = False
                End If
                bApply = (winfo.CF_IsStandardRoundTop = False)
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                    winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bApply = winfo.CF_IsStandardVinylSegHead
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsWindquest = True) Then
                    winfo.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsWindquest = False
                End If
                ' IsWindquest is required as in rule 85137, and the value cached there is reused
                ' where it was computed.
                bApply = winfo.CF_IsWindquest
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsLooseFrameOrSash = True) Then
                    winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApply = (winfo.CF_IsLooseFrameOrSash = False)
            End If
            If (bApply = True) Then

                ' Drill down to variable(s) used in formula.
                sWinWidth = winfo.QV17_Unit_NominalSizeAnswer
                sMullLen = CStr(winfo.iPType)
                sLookUpDimType = "Beige Vinyl Add - Windquest Non Impact DH-SH-SL"

                ' Assign intermediate calculated values to local script variable(s).
                fltLookUpVal = DataAccess.LookupPricingAttr(sLookUpDimType, "0", sWinWidth, sMullLen, m_iPriceBookID)
                fltBasePrice = fltLookUpVal

                ' Calculate.
                fltLookUpVal = fltLookUpVal + priceMod.GetPriceModValue("Base Price")

                ' Assign result to a pricemod(XpertQuestion question label) and optionally, to local script variable(s).
                priceMod.SetPriceModValue("Base Price", fltLookUpVal)

                ' Add to pricing history if the result was calculated and added to the pricemod successfully.
                AddPricingHistory("Base Price", fltLookUpVal, iWindowIndex, -1, -1, -1, "+", 85139, fltBasePrice, False)
            End If
#End Region

#Region "85140 - Beige Vinyl Deduct - Latitude"
            bApply = (winfo.QV35_Unit_ModelAnswer <> "Replacement") AndAlso (IsVisible(winfo.Q35_Unit_Model) = True)
            bApply = bApply AndAlso (winfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso (IsVisible(winfo.Q74_SpeciesFinishColor_ExteriorColor) = True)
            ' From here the Beige rules subtract instead of add. Their conditions are checked in
            ' the order shown and reuse any cached custom conditions.
            If (bApply = True) Then
                If (winfo.CFNotSet_IsSingleHung = True) Then
                    winfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsSingleHung = False
                End If
                bApply = winfo.CF_IsSingleHung
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                    winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardRoundTop = False
                End If
                bApply = (winfo.CF_IsStandardRoundTop = False)
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                    winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bApply = winfo.CF_IsStandardVinylSegHead
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsLatitude = True) Then
                    winfo.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsLatitude = False
                End If
                ' Requires the cached IsLatitude to be True; windows that reach this point in an
                ' earlier rule skip the CustomCondition call.
                bApply = winfo.CF_IsLatitude
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsLooseFrameOrSash = True) Then
                    winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApply = (winfo.CF_IsLooseFrameOrSash = False)
            End If
            If (bApply = True) Then

                ' Drill down to variable(s) used in formula.
                sWinWidth = winfo.QV17_Unit_NominalSizeAnswer
                sMullLen = CStr(winfo.iPType)
                sLookUpDimType = "Beige Vinyl Add - Latitude DH-SH-SL"

                ' Assign intermediate calculated values to local script variable(s).
                fltLookUpVal = DataAccess.LookupPricingAttr(sLookUpDimType, "0", sWinWidth, sMullLen, m_iPriceBookID)
                fltBasePrice = fltLookUpVal

                ' Calculate.
                fltLookUpVal = (priceMod.GetPriceModValue("Base Price") - fltLookUpVal)

                ' Assign result to a pricemod(XpertQuestion question label) and optionally, to local script variable(s).
                priceMod.SetPriceModValue("Base Price", fltLookUpVal)

                ' Add to pricing history if the result was calculated and added to the pricemod successfully.
                AddPricingHistory("Base Price", fltLookUpVal, iWindowIndex, -1, -1, -1, "-", 85140, fltBasePrice, False)
            End If
#End Region

#Region "85141 - Beige Vinyl Deduct - Windquest Impact"
            bApply = (winfo.QV35_Unit_ModelAnswer <> "Replacement") AndAlso (IsVisible(winfo.Q35_Unit_Model) = True)
            bApply = bApply AndAlso (winfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso (IsVisible(winfo.Q74_SpeciesFinishColor_ExteriorColor) = True)
            If (bApply = True) Then
                If (winfo.CFNotSet_IsSingleHung = True) Then
                    winfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsSingleHung = False
                End If
                bApply = winfo.CF_IsSingleHung
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsImpact = True) Then
                    winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsImpact = False
                End If
                ' Impact variant of the deduction: IsImpact must be True.
                bApply = winfo.CF_IsImpact
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                    winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardRoundTop = False
                End If
                bApply = (winfo.CF_IsStandardRoundTop = False)
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                    winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bApply = winfo.CF_IsStandardVinylSegHead
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsWindquest = True) Then
                    winfo.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsWindquest = False
                End If
                bApply = winfo.CF_IsWindquest
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsLooseFrameOrSash = True) Then
                    winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApply = (winfo.CF_IsLooseFrameOrSash = False)
            End If
            If (bApply = True) Then

                ' Drill down to variable(s) used in formula.
                sWinWidth = winfo.QV17_Unit_NominalSizeAnswer
                sMullLen = CStr(winfo.iPType)
                sLookUpDimType = "Beige Vinyl Add - Windquest Impact DH-SH-SL"

                ' Assign intermediate calculated values to local script variable(s).
                fltLookUpVal = DataAccess.LookupPricingAttr(sLookUpDimType, "0", sWinWidth, sMullLen, m_iPriceBookID)
                fltBasePrice = fltLookUpVal

                ' Calculate.
                fltLookUpVal = (priceMod.GetPriceModValue("Base Price") - fltLookUpVal)

                ' Assign result to a pricemod(XpertQuestion question label) and optionally, to local script variable(s).
                priceMod.SetPriceModValue("Base Price", fltLookUpVal)

                ' Add to pricing history if the result was calculated and added to the pricemod successfully.
                AddPricingHistory("Base Price", fltLookUpVal, iWindowIndex, -1, -1, -1, "-", 85141, fltBasePrice, False)
            End If
#End Region

#Region "85142 - Beige Vinyl Deduct - Windquest Non Impact"
            bApply = (winfo.QV35_Unit_ModelAnswer <> "Replacement") AndAlso (IsVisible(winfo.Q35_Unit_Model) = True)
            bApply = bApply AndAlso (winfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige") AndAlso (IsVisible(winfo.Q74_SpeciesFinishColor_ExteriorColor) = True)
            If (bApply = True) Then
                If (winfo.CFNotSet_IsSingleHung = True) Then
                    winfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsSingleHung = False
                End If
                bApply = winfo.CF_IsSingleHung
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsImpact = True) Then
                    winfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsImpact = False
                End If
                ' Non-impact variant of the deduction: IsImpact must be False.
                bApply = (winfo.CF_IsImpact = False)
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                    winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardRoundTop = False
                End If
                bApply = (winfo.CF_IsStandardRoundTop = False)
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                    winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bApply = winfo.CF_IsStandardVinylSegHead
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsWindquest = True) Then
                    winfo.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsWindquest = False
                End If
                bApply = winfo.CF_IsWindquest
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsLooseFrameOrSash = True) Then
                    winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApply = (winfo.CF_IsLooseFrameOrSash = False)
            End If
            If (bApply = True) Then

                ' Drill down to variable(s) used in formula.
                sWinWidth = winfo.QV17_Unit_NominalSizeAnswer
                sMullLen = CStr(winfo.iPType)
                sLookUpDimType = "Beige Vinyl Add - Windquest Non Impact DH-SH-SL"

                ' Assign intermediate calculated values to local script variable(s).
                fltLookUpVal = DataAccess.LookupPricingAttr(sLookUpDimType, "0", sWinWidth, sMullLen, m_iPriceBookID)
                fltBasePrice = fltLookUpVal

                ' Calculate.
                fltLookUpVal = (priceMod.GetPriceModValue("Base Price") - fltLookUpVal)

                ' Assign result to a pricemod(XpertQuestion question label) and optionally, to local script variable(s).
                priceMod.SetPriceModValue("Base Price", fltLookUpVal)

                ' Add to pricing history if the result was calculated and added to the pricemod successfully.
                AddPricingHistory("Base Price", fltLookUpVal, iWindowIndex, -1, -1, -1, "-", 85142, fltBasePrice, False)
            End If
#End Region

#Region "85143 - Latitude SH Insulated Deduct"
            ' Starts from the glass answer "Insulated" with a visible glass question, then checks
            ' vinyl before single hung. IsVinyl may already be cached by the radius multiplier
            ' groups.
            bApply = (winfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(winfo.Q23_Glass_Glass) = True)
            If (bApply = True) Then
                If (winfo.CFNotSet_IsVinyl = True) Then
                    winfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsVinyl = False
                End If
                bApply = winfo.CF_IsVinyl
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsSingleHung = True) Then
                    winfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsSingleHung = False
                End If
                bApply = winfo.CF_IsSingleHung
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardRoundTop = True) Then
                    winfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardRoundTop = False
                End If
                bApply = (winfo.CF_IsStandardRoundTop = False)
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsStandardVinylSegHead = True) Then
                    winfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                bApply = winfo.CF_IsStandardVinylSegHead
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsLatitude = True) Then
                    winfo.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsLatitude = False
                End If
                ' Like the Beige Latitude rules, this rule needs IsLatitude to be True and
                ' IsLooseFrameOrSash to be False.
                bApply = winfo.CF_IsLatitude
            End If
            If (bApply = True) Then
                If (winfo.CFNotSet_IsLooseFrameOrSash = True) Then
                    winfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceMod, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bApply = (winfo.CF_IsLooseFrameOrSash = False)
            End If
            If (bApply = True) Then

                ' Use standard lookup method.
                fltLookUpVal = DimensionalLookup(priceMod.ContainingUnit, _
                                                Nothing, DimensionSets.rpWidthDimensionSetID, False, _
                                                RoundFirst.rpRoundDimension1, "LatitudeSHInsDeduct", 0)

                ' Assign intermediate calculated values to local script variable(s).
                fltBasePrice = fltLookUpVal

                ' Calculate.
                fltLookUpVal = (priceMod.GetPriceModValue("Base Price") - fltLookUpVal)

                ' Assign result to a pricemod(XpertQuestion question label) and optionally, to local script variable(s).
                priceMod.SetPriceModValue("Base Price", fltLookUpVal)

                ' Add to pricing history if the result was calculated and added to the pricemod successfully.
                AddPricingHistory("Base Price", fltLookUpVal, iWindowIndex, -1, -1, -1, "-", 85143, fltBasePrice, False)
            End If
#End Region
        Next

    End Sub

End Class
