' Applies a run of screen, storm-combination and sash-size surcharges to each window by testing a
' fixed series of rule sections against the window's question answers and cached custom
' conditions. Each section builds one Boolean through chained AND tests, and its alternative
' branches reuse that same flag. A positive result feeds a factor, a zero override, a
' price-attribute lookup or a custom value into a named modifier of the window's
' PriceModContainer, followed by one AddPricingHistory call. Three modifiers are touched:
' "Non-Standard Screen Size", "Non-Standard Combo Size" and "Non-Standard Size". The CF_ and
' CFNotSet_ pairs on each WindowInfo_PB7 form a lazily filled cache shared by all sections, so the
' first section that reaches a condition is the one that calls CustomCondition.
Imports System.Math

Imports WeltaRia


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Applies the Section 59 screen, combo and sash-size surcharges to each window in index order.
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos must each hold at least iWindowCount entries,
    ''' because all three are indexed by the window number. With iWindowCount 0 nothing changes.
    ''' Every match updates that window's own price-mod container and writes one pricing-history
    ''' entry.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S59(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' Holds the amount that one charge step contributes, as passed to AddPricingHistory.
        ' mnNewValue holds the modifier value that results. For an assignment step the two are
        ' equal; for a multiply or add step they differ.
        Dim mnFinalValue As Single
        ' Single precision, like the values read from and written to the price-mod container. Each
        ' charge block sets it afresh before use, so nothing carries over from an earlier section
        ' or window.
        Dim mnNewValue As Single
        ' Index into lWsInfos for the window-set search; only the first iWindowsetCount entries
        ' are read.
        Dim miY As Integer
        ' Window index, used for the price-mod list and both info arrays, and passed as the window
        ' position to every AddPricingHistory call.
        Dim miX As Integer
        ' First key for the pricing-attribute lookups in SH F and SH G, filled from the unit's
        ' pricing-lookup answer just before each lookup.
        Dim lstrLookupValue1 As String
        ' Second lookup key; both lookups in this method set it to String.Empty.
        Dim lstrLookupValue2 As String
        ' Pricing-attribute type name passed to DataAccess.LookupPricingAttr; SH F and SH G both
        ' use the same type.
        Dim lstrPAttrTypeID As String
        ' Working flag for every rule test. Each section begins by assigning it outright rather
        ' than combining with its old value, so a result from one section never leaks into the
        ' next.
        Dim blnResult As Boolean
        ' Fetched again for each window from m_lUnitPriceMods. Every read and write in the loop
        ' body uses this window's container, as does every custom-condition and custom-value
        ' parameter.
        Dim oPriceModContainer As PriceModContainer
        Dim oWSInfo As WindowSetInfo_PB7 = Nothing
        ' The current window's answers (the QV and DV fields), the question handles passed to
        ' IsVisible (the Q and D fields), the iCustomSizing and iPType codes and the paired CF_
        ' and CFNotSet_ cache fields all come from this object.
        Dim oWinInfo As WindowInfo_PB7
        Dim oGaInfo As GrilleAppInfo_PB7
        ' Within a window the sections run in a fixed order. Later ones multiply, overwrite or add
        ' to values that earlier ones set, so reordering them changes the price.
        For miX = 0 To iWindowCount - 1
            ' Price mods and window infos share the index miX, so both lists must be kept in the
            ' same order.
            oPriceModContainer = m_lUnitPriceMods.Item(miX)
            ' The array is indexed directly, so one shorter than iWindowCount throws at the first
            ' missing window rather than skipping it.
            oWinInfo = lWinInfos(miX)
            oGaInfo = lGaInfos(miX)
            ' The first window set containing the window is taken. If none does, oWSInfo keeps the
            ' set found for an earlier window, or Nothing for the first.
            For miY = 0 To iWindowsetCount - 1
                ' Contains tests the window object against each set's Windows collection. When
                ' iWindowsetCount is 0 the inner loop never runs and no set is searched.
                If lWsInfos(miY).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWSInfo = lWsInfos(miY)
                    Exit For
                End If
            Next

            'Section 59 - Screen Size - SH A
            If oWinInfo.QV39_Unit_UnitTypeAnswer = "Complete Unit" AndAlso IsVisible(oWinInfo.Q39_Unit_UnitType) Then
                ' Branch one of SH A starts here. The unit-type answer must be exactly "Complete
                ' Unit" and its question must be visible, otherwise the branch fails at once.
                blnResult = True
            Else
                blnResult = False
            End If

            ' The leading blnResult AndAlso skips the answer comparison once the flag is False,
            ' and the Else resets it to False. Inside a branch the flag can therefore only go from
            ' True to False, never back.
            If blnResult AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                blnResult = True
            Else
                blnResult = False
            End If

            If blnResult Then
                ' The colon keeps both statements inside the single-line If. CustomCondition runs
                ' only while the CFNotSet flag is still True, and the flag is cleared in the same
                ' step. Each condition is therefore evaluated at most once per window, and later
                ' sections reuse the cached CF value. Because the check sits behind If blnResult,
                ' a condition is never evaluated once an earlier check has failed. Its flag then
                ' stays set, and the next section that reaches it does the evaluation.
                If oWinInfo.CFNotSet_IsFourWide Then _
                oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsFourWide = False
                ' The cached condition value is copied straight into the flag. A window that is
                ' not four-wide ends branch one here, and the later conditions of this branch stay
                ' unevaluated for now.
                blnResult = oWinInfo.CF_IsFourWide
            End If
            If blnResult Then
                If oWinInfo.CFNotSet_IsGAireAdjustedCutDownCharges Then _
                oWinInfo.CF_IsGAireAdjustedCutDownCharges = CustomCondition("IsGAireAdjustedCutDownCharges", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsGAireAdjustedCutDownCharges = False
                ' Not turns this condition into an exclusion, so a window for which
                ' IsGAireAdjustedCutDownCharges is True fails the branch.
                blnResult = Not oWinInfo.CF_IsGAireAdjustedCutDownCharges
            End If
            If blnResult Then
                If oWinInfo.CFNotSet_IsGAireNoCutDown4Wide Then _
                oWinInfo.CF_IsGAireNoCutDown4Wide = CustomCondition("IsGAireNoCutDown4Wide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsGAireNoCutDown4Wide = False
                ' A second exclusion: windows meeting IsGAireNoCutDown4Wide are dropped.
                blnResult = Not oWinInfo.CF_IsGAireNoCutDown4Wide
            End If
            If blnResult Then
                If oWinInfo.CFNotSet_IsGAireNoCutDownHeight Then _
                oWinInfo.CF_IsGAireNoCutDownHeight = CustomCondition("IsGAireNoCutDownHeight", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsGAireNoCutDownHeight = False
                ' Third exclusion. In this method only this branch and the iCustomSizing = 3
                ' branch evaluate IsGAireNoCutDownHeight.
                blnResult = Not oWinInfo.CF_IsGAireNoCutDownHeight
            End If
            If blnResult Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then _
                oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsSlidingDoor = False
                ' IsSlidingDoor is required, not excluded. Every other SH A branch that uses
                ' custom conditions also requires it.
                blnResult = oWinInfo.CF_IsSlidingDoor
            End If
            ' The vinyl exclusion closes branch one. blnResult now holds the branch result, which
            ' the If Not blnResult blocks below test.
            If blnResult Then
                If oWinInfo.CFNotSet_IsVinyl Then _
                oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                ' The cached flag is inverted only in this expression. CF_IsVinyl itself keeps the
                ' computed value, so later sections read it unchanged.
                blnResult = Not oWinInfo.CF_IsVinyl
            End If

            ' Each If Not blnResult block is an OR branch. It runs only when every branch before
            ' it failed, and it starts by overwriting blnResult. The SH A charge therefore applies
            ' when any one branch matches.
            If Not blnResult Then
                ' Branch two repeats all of branch one's tests and adds iCustomSizing = 3 and a
                ' nominal-size test, so it demands more than branch one did.
                If oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV39_Unit_UnitTypeAnswer = "Complete Unit" AndAlso IsVisible(oWinInfo.Q39_Unit_UnitType) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                ' The nominal-size answer is compared without an IsVisible check. Any answer other
                ' than exactly "Oversized" passes, whether or not its question is shown.
                If blnResult AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult Then
                    ' If branch one got far enough to fill this cache, the stored value is reused
                    ' here and CustomCondition is not called a second time. Otherwise this is
                    ' where the condition is first evaluated.
                    If oWinInfo.CFNotSet_IsFourWide Then _
                    oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsFourWide = False
                    blnResult = oWinInfo.CF_IsFourWide
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsGAireAdjustedCutDownCharges Then _
                    oWinInfo.CF_IsGAireAdjustedCutDownCharges = CustomCondition("IsGAireAdjustedCutDownCharges", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsGAireAdjustedCutDownCharges = False
                    blnResult = Not oWinInfo.CF_IsGAireAdjustedCutDownCharges
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsGAireNoCutDown4Wide Then _
                    oWinInfo.CF_IsGAireNoCutDown4Wide = CustomCondition("IsGAireNoCutDown4Wide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsGAireNoCutDown4Wide = False
                    blnResult = Not oWinInfo.CF_IsGAireNoCutDown4Wide
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsGAireNoCutDownHeight Then _
                    oWinInfo.CF_IsGAireNoCutDownHeight = CustomCondition("IsGAireNoCutDownHeight", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsGAireNoCutDownHeight = False
                    blnResult = Not oWinInfo.CF_IsGAireNoCutDownHeight
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then _
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsSlidingDoor = False
                    blnResult = oWinInfo.CF_IsSlidingDoor
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then _
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                    blnResult = Not oWinInfo.CF_IsVinyl
                End If

            End If
            If Not blnResult Then
                ' Unlike the iCustomSizing = 3 branch, this one does not exclude
                ' IsGAireNoCutDownHeight.
                If oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV39_Unit_UnitTypeAnswer = "Complete Unit" AndAlso IsVisible(oWinInfo.Q39_Unit_UnitType) Then
                    ' Branch three uses iCustomSizing = 4 and otherwise repeats branch two's
                    ' unit-type, nominal-size and sliding-screen tests.
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult Then
                    If oWinInfo.CFNotSet_IsFourWide Then _
                    oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsFourWide = False
                    ' IsFourWide, then the two remaining cut-down exclusions, IsSlidingDoor and
                    ' the vinyl exclusion follow in branch two's order, reading the same caches.
                    blnResult = oWinInfo.CF_IsFourWide
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsGAireAdjustedCutDownCharges Then _
                    oWinInfo.CF_IsGAireAdjustedCutDownCharges = CustomCondition("IsGAireAdjustedCutDownCharges", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsGAireAdjustedCutDownCharges = False
                    blnResult = Not oWinInfo.CF_IsGAireAdjustedCutDownCharges
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsGAireNoCutDown4Wide Then _
                    oWinInfo.CF_IsGAireNoCutDown4Wide = CustomCondition("IsGAireNoCutDown4Wide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsGAireNoCutDown4Wide = False
                    blnResult = Not oWinInfo.CF_IsGAireNoCutDown4Wide
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then _
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsSlidingDoor = False
                    blnResult = oWinInfo.CF_IsSlidingDoor
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then _
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                    blnResult = Not oWinInfo.CF_IsVinyl
                End If

            End If

            If Not blnResult Then
                ' This branch has no unit-type check and no custom conditions. Any unit that is
                ' not Oversized and has a visible "Double Sliding Screen" answer qualifies.
                blnResult = (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' The exact text "Double Sliding Screen" is required. The other SH A branches
                ' match only "Sliding Screen", so a window can satisfy this branch or those, never
                ' both.
                If blnResult AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Double Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

            End If

            If Not blnResult Then
                ' The Left & Right branch needs IsFourWide, IsLooseScreen and IsSlidingDoor. It
                ' checks neither nominal size nor vinyl.
                If oWinInfo.QV76_Unit_SubUnitTypeAnswer = "Left & Right" AndAlso IsVisible(oWinInfo.Q76_Unit_SubUnitType) Then
                    ' Branch five tests the sub-unit type instead of the unit type: "Left & Right"
                    ' must be answered on a visible question.
                    blnResult = True
                Else
                    blnResult = False
                End If

                ' This branch still needs the plain "Sliding Screen" answer, unlike the Double
                ' Sliding Screen branch before it.
                If blnResult AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                ' The four-wide requirement applies here too, but none of the cut-down exclusions
                ' do.
                If blnResult Then
                    If oWinInfo.CFNotSet_IsFourWide Then _
                    oWinInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsFourWide = False
                    blnResult = oWinInfo.CF_IsFourWide
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsLooseScreen Then _
                    oWinInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsLooseScreen = False
                    ' IsLooseScreen is evaluated nowhere else in this method, so its cache is
                    ' filled only when a window reaches this point.
                    blnResult = oWinInfo.CF_IsLooseScreen
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then _
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsSlidingDoor = False
                    blnResult = oWinInfo.CF_IsSlidingDoor
                End If

            End If
            ' SH A charges a window at most once, however many branches could match. The first
            ' branch that passes stops every later If Not blnResult block from running.
            If blnResult Then
                ' Starting from 0 and adding 2 leaves the factor 2 in mnNewValue, whatever an
                ' earlier step had left there.
                mnNewValue = 0
                mnNewValue = mnNewValue + 2
                ' mnFinalValue keeps the factor 2 for the history entry, while mnNewValue becomes
                ' the resulting modifier. Taking mnFinalValue after the multiplication would log
                ' the product instead of the factor.
                mnFinalValue = mnNewValue
                ' The modifier is multiplied, not added. With a stored "Non-Standard Screen Size"
                ' of 15 this writes 30. SH C applies the same factor, so a window matching both
                ' sections ends at 15 x 2 x 2 = 60. A stored value of 0 stays 0.
                mnNewValue = mnNewValue * oPriceModContainer.GetPriceModValue("Non-Standard Screen Size")
                ' The product replaces the stored modifier, so the doubling holds for every later
                ' reader of "Non-Standard Screen Size" on this container.
                oPriceModContainer.SetPriceModValue("Non-Standard Screen Size", mnNewValue)
                ' The arguments are the modifier name, its new value, the window index, three -1
                ' values, the operator tag, a number and the step value. All calls in this method
                ' pass the same three -1 values, and each charge block passes its own number,
                ' 85874 to 85881 in order.
                AddPricingHistory("Non-Standard Screen Size", mnNewValue, miX, -1, -1, -1, "x", 85874, mnFinalValue, False)
            End If

            'Section 59 - Screen Size - SH C
            If oWinInfo.QV20_Unit_HingingAnswer = "AFA" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging) Then
                ' SH C branch one replaces the complete-unit test with a visible hinging answer of
                ' "AFA", and it still needs a visible "Sliding Screen" answer.
                blnResult = True
            Else
                blnResult = False
            End If

            If blnResult AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                blnResult = True
            Else
                blnResult = False
            End If

            ' SH C needs IsThreeWide, where SH A needs IsFourWide; both exclude vinyl units.
            If blnResult Then
                If oWinInfo.CFNotSet_IsThreeWide Then _
                oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsThreeWide = False
                ' Only SH C uses IsThreeWide in this method, so its cache is first filled here
                ' when the hinging and screen tests pass.
                blnResult = oWinInfo.CF_IsThreeWide
            End If
            If blnResult Then
                If oWinInfo.CFNotSet_IsVinyl Then _
                oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                ' SH A may already have filled the vinyl cache for this window; in that case
                ' CustomCondition is not called again.
                blnResult = Not oWinInfo.CF_IsVinyl
            End If

            If Not blnResult Then
                ' Branch two puts iCustomSizing = 3 and the nominal-size test in front of branch
                ' one's tests. Unlike the SH A branches, it carries no cut-down or sliding-door
                ' conditions.
                If oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV20_Unit_HingingAnswer = "AFA" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult Then
                    If oWinInfo.CFNotSet_IsThreeWide Then _
                    oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsThreeWide = False
                    blnResult = oWinInfo.CF_IsThreeWide
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then _
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                    blnResult = Not oWinInfo.CF_IsVinyl
                End If

            End If
            If Not blnResult Then
                ' Branch three matches branch two except for iCustomSizing = 4. SH C has no
                ' counterpart to SH A's Double Sliding Screen or Left & Right branches.
                If oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV20_Unit_HingingAnswer = "AFA" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Sliding Screen" AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult Then
                    If oWinInfo.CFNotSet_IsThreeWide Then _
                    oWinInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsThreeWide = False
                    blnResult = oWinInfo.CF_IsThreeWide
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then _
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                    blnResult = Not oWinInfo.CF_IsVinyl
                End If

            End If

            ' The body repeats the SH A charge, and its history entry differs only in the number
            ' passed, 85875.
            If blnResult Then
                mnNewValue = 0
                mnNewValue = mnNewValue + 2
                mnFinalValue = mnNewValue
                mnNewValue = mnNewValue * oPriceModContainer.GetPriceModValue("Non-Standard Screen Size")
                oPriceModContainer.SetPriceModValue("Non-Standard Screen Size", mnNewValue)
                AddPricingHistory("Non-Standard Screen Size", mnNewValue, miX, -1, -1, -1, "x", 85875, mnFinalValue, False)
            End If

            'Section 59 - Screen Size - SH D
            If oWinInfo.CFNotSet_IsApprovedOctagonVent Then _
            oWinInfo.CF_IsApprovedOctagonVent = CustomCondition("IsApprovedOctagonVent", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsApprovedOctagonVent = False
            ' SH D and SH E assign 0 with "=". A matching window therefore ends with no
            ' "Non-Standard Screen Size" charge, whatever SH A and SH C produced before.
            blnResult = oWinInfo.CF_IsApprovedOctagonVent
            ' The cache fill above sits behind no earlier test, so IsApprovedOctagonVent is
            ' evaluated for every window that has not cached it yet.
            If blnResult Then
                ' The zero is written straight into the container; the stored value is never read
                ' first.
                mnNewValue = 0
                ' The step value equals the new value, 0, so the history shows the override itself
                ' rather than a factor.
                mnFinalValue = mnNewValue
                oPriceModContainer.SetPriceModValue("Non-Standard Screen Size", mnNewValue)
                ' The "=" tag records an assignment, where SH A and SH C record "x".
                AddPricingHistory("Non-Standard Screen Size", mnNewValue, miX, -1, -1, -1, "=", 85876, mnFinalValue, False)
            End If

            'Section 59 - Screen Size - SH E
            If oWinInfo.CFNotSet_IsComponentParts Then _
            oWinInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsComponentParts = False
            ' This is the same override as SH D, evaluated independently. If both match, the value
            ' is 0 and two history entries are written.
            blnResult = oWinInfo.CF_IsComponentParts
            ' IsComponentParts is likewise evaluated for every window, whatever SH D decided.
            If blnResult Then
                mnNewValue = 0
                mnFinalValue = mnNewValue
                oPriceModContainer.SetPriceModValue("Non-Standard Screen Size", mnNewValue)
                AddPricingHistory("Non-Standard Screen Size", mnNewValue, miX, -1, -1, -1, "=", 85877, mnFinalValue, False)
            End If

            'Section 59 - Screen Size - SH F
            If oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                ' SH F branch one needs iCustomSizing = 2 and a nominal size other than
                ' "Oversized". The visibility of the nominal-size question is not checked.
                blnResult = True
            Else
                blnResult = False
            End If

            ' The storm-window answer counts only while its question is visible; a "Yes" on a
            ' hidden question does not charge.
            If blnResult AndAlso oWinInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q77_HardwareAccessories_StormWindowCombination) Then
                blnResult = True
            Else
                blnResult = False
            End If

            If Not blnResult Then
                ' Branch two accepts iCustomSizing = 4 with the same storm-combination test, and
                ' sizing 3 is left to SH G.
                If oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q77_HardwareAccessories_StormWindowCombination) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

            End If

            If blnResult Then
                ' The unit's pricing-lookup answer is used unchanged as the first key, with no
                ' visibility check guarding it.
                lstrLookupValue1 = oWinInfo.QV16_Unit_PricingLookupAnswer
                lstrLookupValue2 = String.Empty
                lstrPAttrTypeID = "Combo - non standard size 2017"
                ' The price comes from the "Combo - non standard size 2017" pricing attribute for
                ' the current price book, keyed by the unit's pricing-lookup answer.
                mnNewValue = DataAccess.LookupPricingAttr(lstrPAttrTypeID, "0", lstrLookupValue1, lstrLookupValue2, m_iPriceBookID)
                ' The logged step value equals the assigned value, because SH F stores the lookup
                ' result unchanged.
                mnFinalValue = mnNewValue
                ' SH F assigns rather than adds, replacing any earlier "Non-Standard Combo Size"
                ' value. It must stay ahead of SH G, whose addition builds on this result.
                oPriceModContainer.SetPriceModValue("Non-Standard Combo Size", mnNewValue)
                AddPricingHistory("Non-Standard Combo Size", mnNewValue, miX, -1, -1, -1, "=", 85878, mnFinalValue, False)
            End If

            'Section 59 - Screen Size - SH G
            If oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                ' SH G accepts iCustomSizing 3 or 4, while SH F accepts 2 or 4. Both use the same
                ' nominal-size and storm-combination tests.
                blnResult = True
            Else
                blnResult = False
            End If

            If blnResult AndAlso oWinInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q77_HardwareAccessories_StormWindowCombination) Then
                blnResult = True
            Else
                blnResult = False
            End If

            If Not blnResult Then
                If oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q77_HardwareAccessories_StormWindowCombination) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

            End If

            If blnResult Then
                lstrLookupValue1 = oWinInfo.QV16_Unit_PricingLookupAnswer
                lstrLookupValue2 = String.Empty
                lstrPAttrTypeID = "Combo - non standard size 2017"
                ' LookupPricingAttr is called again rather than reusing SH F's result, so a
                ' sizing-4 window makes this call twice with identical arguments.
                mnNewValue = DataAccess.LookupPricingAttr(lstrPAttrTypeID, "0", lstrLookupValue1, lstrLookupValue2, m_iPriceBookID)
                mnFinalValue = mnNewValue
                ' Unlike SH F, this step adds to the stored value. With iCustomSizing = 4 both SH
                ' F and SH G match. A lookup result of 40 is first assigned by SH F and then added
                ' again here, giving 80. With iCustomSizing = 3 only this step runs, and it adds
                ' 40 to whatever the modifier already held.
                mnNewValue = mnNewValue + oPriceModContainer.GetPriceModValue("Non-Standard Combo Size")
                ' The total is written back, so a later reader of "Non-Standard Combo Size" sees
                ' the combined amount, not the lookup value alone.
                oPriceModContainer.SetPriceModValue("Non-Standard Combo Size", mnNewValue)
                ' The "+" tag marks an additive step. The logged step value is the lookup result,
                ' and the modifier value is the running total.
                AddPricingHistory("Non-Standard Combo Size", mnNewValue, miX, -1, -1, -1, "+", 85879, mnFinalValue, False)
            End If

            'Section 59 - Screen Size - SH H
            If oWinInfo.iPType = 11 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit) Then
                ' SH H branch one needs iPType = 11, iCustomSizing = 2 and a visible "Even" answer
                ' for the sash split.
                blnResult = True
            Else
                blnResult = False
            End If

            ' Each model exclusion also requires the model question to be visible. A hidden model
            ' question therefore blocks the charge just as one of the listed models does.
            If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                blnResult = True
            Else
                blnResult = False
            End If

            ' Every model exclusion compares the same model answer, so a window is excluded when
            ' its model is any one of the three names.
            If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                blnResult = True
            Else
                blnResult = False
            End If

            If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                blnResult = True
            Else
                blnResult = False
            End If

            ' Nominal size is tested after the model checks and, as elsewhere, without a
            ' visibility check.
            If blnResult AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                blnResult = True
            Else
                blnResult = False
            End If

            If blnResult Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then _
                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsCompleteUnit = False
                ' IsCompleteUnit is a cached custom condition, separate from the unit-type answer
                ' that SH A compares against "Complete Unit".
                blnResult = oWinInfo.CF_IsCompleteUnit
            End If
            If blnResult Then
                If oWinInfo.CFNotSet_IsPocketWindow Then _
                oWinInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsPocketWindow = False
                ' Pocket windows are excluded through Not, and sash kits and vinyl units follow in
                ' the same way, matching the exclusion style of SH A.
                blnResult = Not oWinInfo.CF_IsPocketWindow
            End If
            If blnResult Then
                If oWinInfo.CFNotSet_IsSashKit Then _
                oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsSashKit = False
                blnResult = Not oWinInfo.CF_IsSashKit
            End If
            ' The vinyl exclusion reuses the cache that SH A or SH C may already have filled for
            ' this window.
            If blnResult Then
                If oWinInfo.CFNotSet_IsVinyl Then _
                oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                blnResult = Not oWinInfo.CF_IsVinyl
            End If

            ' The three branches differ only in iCustomSizing (2, 4, 3) and in the order of the
            ' model checks. That order does not change the result, since all checks are ANDed. The
            ' sizing values are distinct, so at most one branch can pass.
            If Not blnResult Then
                If oWinInfo.iPType = 11 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then _
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsCompleteUnit = False
                    blnResult = oWinInfo.CF_IsCompleteUnit
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsPocketWindow Then _
                    oWinInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsPocketWindow = False
                    blnResult = Not oWinInfo.CF_IsPocketWindow
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsSashKit Then _
                    oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsSashKit = False
                    blnResult = Not oWinInfo.CF_IsSashKit
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then _
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                    blnResult = Not oWinInfo.CF_IsVinyl
                End If

            End If
            If Not blnResult Then
                If oWinInfo.iPType = 11 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then _
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsCompleteUnit = False
                    blnResult = oWinInfo.CF_IsCompleteUnit
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsPocketWindow Then _
                    oWinInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsPocketWindow = False
                    blnResult = Not oWinInfo.CF_IsPocketWindow
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsSashKit Then _
                    oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsSashKit = False
                    blnResult = Not oWinInfo.CF_IsSashKit
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then _
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                    blnResult = Not oWinInfo.CF_IsVinyl
                End If

            End If

            ' Reached when one of the three SH H branches passed, so the charge is added at most
            ' once per window.
            If blnResult Then
                ' The charge comes from the "ReturnNonStandardSizeCharge" custom value. It is
                ' added to "Non-Standard Size", so it accumulates on top of any amount already
                ' stored there. Example: stored 25 plus custom value 10 gives 35, and 10 is logged
                ' as the step value.
                mnNewValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(oPriceModContainer, m_iPriceBookID))
                mnFinalValue = mnNewValue
                mnNewValue = mnNewValue + oPriceModContainer.GetPriceModValue("Non-Standard Size")
                oPriceModContainer.SetPriceModValue("Non-Standard Size", mnNewValue)
                AddPricingHistory("Non-Standard Size", mnNewValue, miX, -1, -1, -1, "+", 85880, mnFinalValue, False)
            End If

            'Section 59 - Screen Size - SH I
            If oWinInfo.iPType = 9 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit) Then
                blnResult = True
            Else
                blnResult = False
            End If

            If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                blnResult = True
            Else
                blnResult = False
            End If

            If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                blnResult = True
            Else
                blnResult = False
            End If

            If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                blnResult = True
            Else
                blnResult = False
            End If

            If blnResult AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                blnResult = True
            Else
                blnResult = False
            End If

            If blnResult Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then _
                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsCompleteUnit = False
                blnResult = oWinInfo.CF_IsCompleteUnit
            End If
            If blnResult Then
                If oWinInfo.CFNotSet_IsPocketWindow Then _
                oWinInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsPocketWindow = False
                blnResult = Not oWinInfo.CF_IsPocketWindow
            End If
            If blnResult Then
                If oWinInfo.CFNotSet_IsSashKit Then _
                oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsSashKit = False
                blnResult = Not oWinInfo.CF_IsSashKit
            End If
            If blnResult Then
                If oWinInfo.CFNotSet_IsVinyl Then _
                oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                blnResult = Not oWinInfo.CF_IsVinyl
            End If

            If Not blnResult Then
                If oWinInfo.iPType = 9 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then _
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsCompleteUnit = False
                    blnResult = oWinInfo.CF_IsCompleteUnit
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsPocketWindow Then _
                    oWinInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsPocketWindow = False
                    blnResult = Not oWinInfo.CF_IsPocketWindow
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsSashKit Then _
                    oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsSashKit = False
                    blnResult = Not oWinInfo.CF_IsSashKit
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then _
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                    blnResult = Not oWinInfo.CF_IsVinyl
                End If

            End If
            If Not blnResult Then
                If oWinInfo.iPType = 9 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWinInfo.D75_SashSplit) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
                    blnResult = True
                Else
                    blnResult = False
                End If

                If blnResult Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then _
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsCompleteUnit = False
                    blnResult = oWinInfo.CF_IsCompleteUnit
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsPocketWindow Then _
                    oWinInfo.CF_IsPocketWindow = CustomCondition("IsPocketWindow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsPocketWindow = False
                    blnResult = Not oWinInfo.CF_IsPocketWindow
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsSashKit Then _
                    oWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsSashKit = False
                    blnResult = Not oWinInfo.CF_IsSashKit
                End If
                If blnResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then _
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWinInfo.CFNotSet_IsVinyl = False
                    blnResult = Not oWinInfo.CF_IsVinyl
                End If

            End If

            If blnResult Then
                mnNewValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(oPriceModContainer, m_iPriceBookID))
                mnFinalValue = mnNewValue
                mnNewValue = mnNewValue + oPriceModContainer.GetPriceModValue("Non-Standard Size")
                oPriceModContainer.SetPriceModValue("Non-Standard Size", mnNewValue)
                AddPricingHistory("Non-Standard Size", mnNewValue, miX, -1, -1, -1, "+", 85881, mnFinalValue, False)
            End If

        Next miX
    End Sub

End Class
