' Applies glass-related price adjustments to each window of a unit. For each window index, the
' method pairs the window's info with the price-mod container at the same index and runs seven
' rule blocks in a fixed order. Each block ORs one or more AND-chains of window properties and
' cached custom conditions. When a block passes, it either overwrites the "Insulated Glass Deduct"
' mod or adds to the "Base Price" mod, using a value from DimensionalLookup, and logs the change
' through AddPricingHistory. Custom condition results are stored on the window info the first time
' they are needed, so later tests and blocks for the same window reuse them.
Imports System.Math
Imports WeltaRia.Data
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.Interface

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " Internal Utility Members " ' ---------------------------------------------------------------------

    ''' <summary>
    ''' lWinInfos, lGaInfos and m_lUnitPriceMods are read at the same index i for every i below
    ''' iWindowCount, so each must hold at least that many entries. lWsInfos must hold at least
    ''' iWindowsetCount entries. A short list makes the indexing throw partway through, after
    ''' earlier windows' mods have already been changed. When iWindowCount is zero or negative, the
    ''' loop body never runs and nothing is modified.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S124(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, _
            ByVal iWindowsetCount As Integer, _
            ByVal oWrap As WeltaRia.AVSAWrapping, _
            ByVal wrapProps As WrapInfo_PB7, _
            ByVal lWsInfos() As WindowSetInfo_PB7, _
            ByVal lMullInfos() As MullInfo_PB7, _
            ByVal lWinInfos() As WindowInfo_PB7, _
            ByVal lGaInfos() As GrilleAppInfo_PB7, _
            ByVal lGlassInfos()() As GlassInfo_PB7, _
            ByVal lSlabInfos()() As SlabInfo_PB7, _
            ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Holds the lookup result. In the "+" blocks it then becomes the new Base Price total,
        ' which is written back and logged.
        Dim fInPriceLookupValue As Single
        ' Keeps the raw lookup amount before any addition, so the history entry can record both
        ' the resulting mod value and the amount that produced it.
        Dim fOutPriceLookupValue As Single
        Dim gaInfo As GrilleAppInfo_PB7

        ' The container for the current window. Every GetPriceModValue and SetPriceModValue call
        ' in the loop goes through it, and every CustomCondition call receives it.
        Dim pmContainer As PriceModContainer

        Dim current_Window As WindowInfo_PB7
        ' Set to Nothing only once, before the loop, and not reset for each window.
        Dim l_Windowset As WindowSetInfo_PB7 = Nothing

        ' Each window is processed independently, and its blocks run top to bottom. A later Base
        ' Price block for the same window reads the total left by an earlier one.
        For i As Integer = 0 To iWindowCount - 1
            ' The container is chosen by position, so m_lUnitPriceMods must be ordered the same
            ' way as lWinInfos for the adjustments to land on the right window.
            pmContainer = m_lUnitPriceMods.Item(i)
            current_Window = lWinInfos(i)
            gaInfo = lGaInfos(i)

            ' Linear search over the window sets. Exit For makes the first set whose Windows
            ' contains this window's oWindow the one kept. If no set contains it, l_Windowset is
            ' not reassigned and keeps the value found for an earlier window, or Nothing on the
            ' first pass.
            For ws As Integer = 0 To iWindowsetCount - 1
                If (lWsInfos(ws).windowSet.Windows.Contains(current_Window.oWindow)) Then
                    l_Windowset = lWsInfos(ws)
                    Exit For
                End If
            Next

            ' Shared by all seven blocks. Each block assigns it afresh before testing, so no
            ' result carries from one block into the next.
            Dim evaluateGeneratedIf As Boolean

#Region " GENERATED CODE BLOCK: if " ' ---------------------------------------------------------------------

            ' First alternative for the series 37 sliding-door addition. It requires series 37 and
            ' a size answer other than "Oversized", then, in order: not impact, loose frame,
            ' sliding door, and not KVWPocketReplacement. This alternative has no glass test.
            evaluateGeneratedIf = (current_Window.iSeriesID = 37) AndAlso Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
            If (evaluateGeneratedIf) Then
                ' While CFNotSet_IsImpact is True, the condition is evaluated once through
                ' CustomCondition with this window's container and m_iPriceBookID. The result goes
                ' into CF_IsImpact and the flag is cleared, so every later test of IsImpact for
                ' this window reads the stored result. The same pattern guards every custom
                ' condition below.
                If (current_Window.CFNotSet_IsImpact) Then
                    current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsImpact = False
                End If
                ' Not makes this link require the condition to be False. For a series 37 window
                ' that reached this test, an impact unit ends the chain here, and IsLooseFrame,
                ' IsSlidingDoor and KVWPocketReplacement are never evaluated for it in this block.
                evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsLooseFrame) Then
                    current_Window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsLooseFrame = False
                End If
                ' Unlike IsImpact, this link requires the condition to be True. Because each If
                ' only runs while the chain is still True, a window failing here never has
                ' IsSlidingDoor computed by this alternative.
                evaluateGeneratedIf = (current_Window.CF_IsLooseFrame)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsSlidingDoor) Then
                    current_Window.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsSlidingDoor = False
                End If
                evaluateGeneratedIf = (current_Window.CF_IsSlidingDoor)
            End If
            ' The pocket-replacement test comes last in every chain, so it is only computed once
            ' all cheaper and earlier tests have passed.
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_KVWPocketReplacement) Then
                    current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_KVWPocketReplacement = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
            End If

            ' Runs only when the first rule set failed, and rebuilds the flag from scratch. This
            ' set needs visible Insulated glass, non-impact, loose sash, sliding door and no
            ' KVWPocketReplacement. Conditions cached by the first set are reused here without
            ' being recomputed.
            If Not (evaluateGeneratedIf) Then
                evaluateGeneratedIf = (current_Window.iSeriesID = 37) AndAlso Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
                ' AndAlso stops before IsVisible is called when the glass answer is not
                ' "Insulated", so visibility is only checked for insulated-glass windows.
                evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsImpact) Then
                        current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsImpact = False
                    End If
                    ' If the first alternative already evaluated IsImpact, this reads the stored
                    ' value, so both alternatives agree on impact for the same window.
                    evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsLooseSash) Then
                        current_Window.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsLooseSash = False
                    End If
                    evaluateGeneratedIf = (current_Window.CF_IsLooseSash)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsSlidingDoor) Then
                        current_Window.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsSlidingDoor = False
                    End If
                    evaluateGeneratedIf = (current_Window.CF_IsSlidingDoor)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_KVWPocketReplacement) Then
                        current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_KVWPocketReplacement = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
                End If
            End If

            ' Reached when either alternative passed. The lookup amount is added to the existing
            ' Base Price rather than replacing it.
            If (evaluateGeneratedIf) Then

#Region "Windquest Sliders Sgl Height Series 37"

                ' The unit comes from the container, not from current_Window. The named table is
                ' the only argument that differs between the series 37 sliding-door and
                ' double-hung blocks that add to Base Price.
                fInPriceLookupValue = DimensionalLookup(pmContainer.ContainingUnit, _
                    Nothing, _
                    DimensionSets.FlatWidthByHeight, _
                    False, _
                    WeltaRia.Data.RoundFirst.Height, _
                    "WindquestSPInsDeduct-NonImpact", 0)
                ' Captured before the addition below, so the history records the amount applied
                ' and not the new total.
                fOutPriceLookupValue = fInPriceLookupValue
                ' Worked example: if the lookup returns -12.5 and Base Price is 300, the running
                ' value becomes 287.5. That total is written back, and the history entry gets
                ' 287.5 as the value and -12.5 as the amount.
                fInPriceLookupValue += pmContainer.GetPriceModValue("Base Price")
                pmContainer.SetPriceModValue("Base Price", fInPriceLookupValue)
                ' History arguments: mod name, resulting value, window index i, three -1 values
                ' passed the same way by every block here, the operator string ("+" for
                ' additions), a number distinct to each block, the raw amount and False.
                AddPricingHistory("Base Price", fInPriceLookupValue, i, -1, -1, -1, _
                    "+", 86287, fOutPriceLookupValue, False)

#End Region

            End If

#End Region

#Region " GENERATED CODE BLOCK: if " ' ---------------------------------------------------------------------

            ' Series 32 Casement_Awning, not Oversized, with visible "Insulated" glass, and not
            ' loose frame-or-sash, not loose glass and not KVWPocketReplacement. It has one
            ' alternative only, so no fallback chain follows.
            evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Casement_Awning) AndAlso (current_Window.iSeriesID = 32) AndAlso _
                Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
            evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
            If (evaluateGeneratedIf) Then
                ' IsLooseFrameOrSash is a separate cached condition from IsLooseFrame and
                ' IsLooseSash. Computing one does not fill in the others.
                If (current_Window.CFNotSet_IsLooseFrameOrSash) Then
                    current_Window.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' The chain requires IsLooseFrameOrSash to be False, while the next block asks for
                ' IsLooseFrame or IsLooseSash to be True.
                evaluateGeneratedIf = Not (current_Window.CF_IsLooseFrameOrSash)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsLooseGlass) Then
                    current_Window.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsLooseGlass = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_IsLooseGlass)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_KVWPocketReplacement) Then
                    current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_KVWPocketReplacement = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
            End If

            ' This block writes "Insulated Glass Deduct" instead of adjusting Base Price.
            If (evaluateGeneratedIf) Then

#Region "Latitude Double Hung Series 32"

                ' Same table name as the series 32 Base Price block that follows. A window can
                ' only reach both if it passes both sets of custom-condition tests.
                fInPriceLookupValue = DimensionalLookup(pmContainer.ContainingUnit, _
                    Nothing, _
                    DimensionSets.FlatWidthByHeight, _
                    False, _
                    WeltaRia.Data.RoundFirst.Height, _
                    "LatitudeDHInsDeduct", 0)
                fOutPriceLookupValue = fInPriceLookupValue
                ' "=" overwrites whatever the mod held. The other overwriting blocks need series
                ' 37, and they split on IsImpact (the second needs it True, the third False), so
                ' at most one of the three writes this mod for a given window.
                pmContainer.SetPriceModValue("Insulated Glass Deduct", fInPriceLookupValue)
                ' The value and amount passed to history are equal here, because nothing is added
                ' to the lookup.
                AddPricingHistory("Insulated Glass Deduct", fInPriceLookupValue, i, -1, -1, -1, _
                    "=", 86288, fOutPriceLookupValue, False)

#End Region

            End If

#End Region

#Region " GENERATED CODE BLOCK: if " ' ---------------------------------------------------------------------

            ' First alternative for the series 32 Base Price addition: Casement_Awning, series 32,
            ' not Oversized, loose frame and not KVWPocketReplacement, with no glass test.
            evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Casement_Awning) AndAlso (current_Window.iSeriesID = 32) AndAlso _
                Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsLooseFrame) Then
                    current_Window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsLooseFrame = False
                End If
                ' Reuses CF_IsLooseFrame if the earlier series 37 test already computed it for
                ' this window. Because the series tests differ, that only happens through a cached
                ' value set before this method ran.
                evaluateGeneratedIf = (current_Window.CF_IsLooseFrame)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_KVWPocketReplacement) Then
                    current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_KVWPocketReplacement = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
            End If

            ' Second alternative, tried only when the first fails. It restates the product and
            ' size tests, then requires visible "Insulated" glass, loose sash and not
            ' KVWPocketReplacement.
            If Not (evaluateGeneratedIf) Then
                evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Casement_Awning) AndAlso (current_Window.iSeriesID = 32) AndAlso _
                    Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
                evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsLooseSash) Then
                        current_Window.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsLooseSash = False
                    End If
                    ' Loose sash replaces loose frame here. A window that is loose frame but fails
                    ' the pocket test in the first alternative still reaches this one.
                    evaluateGeneratedIf = (current_Window.CF_IsLooseSash)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_KVWPocketReplacement) Then
                        current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_KVWPocketReplacement = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
                End If
            End If

            ' Either series 32 alternative leads to the same addition.
            If (evaluateGeneratedIf) Then

#Region "Latitude Double Hung Series 32"

                fInPriceLookupValue = DimensionalLookup(pmContainer.ContainingUnit, _
                    Nothing, _
                    DimensionSets.FlatWidthByHeight, _
                    False, _
                    WeltaRia.Data.RoundFirst.Height, _
                    "LatitudeDHInsDeduct", 0)
                fOutPriceLookupValue = fInPriceLookupValue
                ' Example: a lookup of -8 on a Base Price of 150 gives 142. A Base Price block
                ' earlier in this window would already have changed the 150.
                fInPriceLookupValue += pmContainer.GetPriceModValue("Base Price")
                pmContainer.SetPriceModValue("Base Price", fInPriceLookupValue)
                ' The "+" operator and the raw amount mark this as an addition in the history, as
                ' in the first block.
                AddPricingHistory("Base Price", fInPriceLookupValue, i, -1, -1, -1, _
                    "+", 86289, fOutPriceLookupValue, False)

#End Region

            End If

#End Region

#Region " GENERATED CODE BLOCK: if " ' ---------------------------------------------------------------------

            ' Series 37, not Oversized, with visible "Insulated" glass, then double hung, impact,
            ' not loose frame-or-sash, not loose glass and not KVWPocketReplacement.
            evaluateGeneratedIf = (current_Window.iSeriesID = 37) AndAlso Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
            evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
            If (evaluateGeneratedIf) Then
                ' IsDoubleHung is first computed here. The next block reads the stored value
                ' instead of calling CustomCondition again.
                If (current_Window.CFNotSet_IsDoubleHung) Then
                    current_Window.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsDoubleHung = False
                End If
                evaluateGeneratedIf = (current_Window.CF_IsDoubleHung)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsImpact) Then
                    current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsImpact = False
                End If
                ' The opposite of the first block's requirement on the same cached IsImpact value.
                ' A series 37 window therefore cannot pass both this chain and the first block's
                ' chains.
                evaluateGeneratedIf = (current_Window.CF_IsImpact)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsLooseFrameOrSash) Then
                    current_Window.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' The pairing of not loose frame-or-sash with an "=" write mirrors the series 32
                ' deduction block above.
                evaluateGeneratedIf = Not (current_Window.CF_IsLooseFrameOrSash)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsLooseGlass) Then
                    current_Window.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsLooseGlass = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_IsLooseGlass)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_KVWPocketReplacement) Then
                    current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_KVWPocketReplacement = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
            End If

            ' Sets the deduct mod from the impact table for series 37 double-hung windows.
            If (evaluateGeneratedIf) Then

#Region "Windquest Double Hung Dbl-Height Series 37"

                ' The "-Impact" table is used here and in the next block. The transom blocks
                ' further down use a "-NonImpact" table.
                fInPriceLookupValue = DimensionalLookup(pmContainer.ContainingUnit, _
                    Nothing, _
                    DimensionSets.FlatWidthByHeight, _
                    False, _
                    WeltaRia.Data.RoundFirst.Height, _
                    "WindquestDHInsDeduct-Impact", 0)
                fOutPriceLookupValue = fInPriceLookupValue
                ' Overwrites the deduct mod, as in the series 32 block. The numeric argument in
                ' the history call is the only thing that tells these entries apart from the other
                ' "=" entries.
                pmContainer.SetPriceModValue("Insulated Glass Deduct", fInPriceLookupValue)
                AddPricingHistory("Insulated Glass Deduct", fInPriceLookupValue, i, -1, -1, -1, _
                    "=", 86290, fOutPriceLookupValue, False)

#End Region

            End If

#End Region

#Region " GENERATED CODE BLOCK: if " ' ---------------------------------------------------------------------

            ' First alternative for the series 37 double-hung addition: series 37, not Oversized,
            ' double hung, impact, loose frame and not KVWPocketReplacement, with no glass test.
            evaluateGeneratedIf = (current_Window.iSeriesID = 37) AndAlso Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsDoubleHung) Then
                    current_Window.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsDoubleHung = False
                End If
                ' When the previous block ran past its glass test, this reads the stored
                ' IsDoubleHung result.
                evaluateGeneratedIf = (current_Window.CF_IsDoubleHung)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsImpact) Then
                    current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsImpact = False
                End If
                ' Impact must be True, so the first block and this one cannot both add to Base
                ' Price for the same window.
                evaluateGeneratedIf = (current_Window.CF_IsImpact)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsLooseFrame) Then
                    current_Window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsLooseFrame = False
                End If
                evaluateGeneratedIf = (current_Window.CF_IsLooseFrame)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_KVWPocketReplacement) Then
                    current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_KVWPocketReplacement = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
            End If

            ' Fallback alternative: the same product tests plus visible "Insulated" glass, double
            ' hung, impact, loose sash and not KVWPocketReplacement.
            If Not (evaluateGeneratedIf) Then
                evaluateGeneratedIf = (current_Window.iSeriesID = 37) AndAlso Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
                evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsDoubleHung) Then
                        current_Window.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsDoubleHung = False
                    End If
                    ' Re-checked because the first alternative can fail on a later link. The check
                    ' costs nothing new, since the value is already cached.
                    evaluateGeneratedIf = (current_Window.CF_IsDoubleHung)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsImpact) Then
                        current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsImpact = False
                    End If
                    evaluateGeneratedIf = (current_Window.CF_IsImpact)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsLooseSash) Then
                        current_Window.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsLooseSash = False
                    End If
                    evaluateGeneratedIf = (current_Window.CF_IsLooseSash)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_KVWPocketReplacement) Then
                        current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_KVWPocketReplacement = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
                End If
            End If

            ' Adds the impact table amount to Base Price when either alternative passed.
            If (evaluateGeneratedIf) Then

#Region "Windquest Double Hung Dbl-Height Series 37"

                fInPriceLookupValue = DimensionalLookup(pmContainer.ContainingUnit, _
                    Nothing, _
                    DimensionSets.FlatWidthByHeight, _
                    False, _
                    WeltaRia.Data.RoundFirst.Height, _
                    "WindquestDHInsDeduct-Impact", 0)
                fOutPriceLookupValue = fInPriceLookupValue
                ' Example: with a Base Price of 410 and a lookup of -20, the new Base Price is 390
                ' and the history records 390 and -20.
                fInPriceLookupValue += pmContainer.GetPriceModValue("Base Price")
                pmContainer.SetPriceModValue("Base Price", fInPriceLookupValue)
                ' Same history layout as the other "+" entries. Only the block's number and the
                ' amounts differ.
                AddPricingHistory("Base Price", fInPriceLookupValue, i, -1, -1, -1, _
                    "+", 86291, fOutPriceLookupValue, False)

#End Region

            End If

#End Region

#Region " GENERATED CODE BLOCK: if " ' ---------------------------------------------------------------------

            ' Three alternatives that differ only in the iPType and iBasePType pair: Method_A over
            ' Method_A, Method_A over Stationary_Side, or Transom over Method_A. Each also needs
            ' series 37, a Rectangle configuration, not Oversized, visible "Insulated" glass, not
            ' impact, not loose frame-or-sash, not loose glass and not KVWPocketReplacement.
            evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Method_A) AndAlso (current_Window.iBasePType = WeltaRia.ProductTypes.Method_A) AndAlso _
                (current_Window.iSeriesID = 37) AndAlso (current_Window.iPConf = WeltaRia.ProductConfigurations.Rectangle) AndAlso _
                Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
            evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsImpact) Then
                    current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsImpact = False
                End If
                ' A window already marked impact by an earlier block fails here at once from the
                ' stored value. This keeps this deduct write and the impact deduct write from both
                ' happening.
                evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsLooseFrameOrSash) Then
                    current_Window.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' The same three negative tests are repeated in each alternative below. Only the
                ' first alternative to reach them can trigger the CustomCondition calls, and later
                ' alternatives read the stored results.
                evaluateGeneratedIf = Not (current_Window.CF_IsLooseFrameOrSash)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsLooseGlass) Then
                    current_Window.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsLooseGlass = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_IsLooseGlass)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_KVWPocketReplacement) Then
                    current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_KVWPocketReplacement = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
            End If

            ' Tried only when the Method_A-over-Method_A chain fails. Since iBasePType cannot be
            ' both Method_A and Stationary_Side, a window failing the first alternative on its
            ' base type can pass here.
            If Not (evaluateGeneratedIf) Then
                evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Method_A) AndAlso (current_Window.iBasePType = WeltaRia.ProductTypes.Stationary_Side) AndAlso _
                    (current_Window.iSeriesID = 37) AndAlso (current_Window.iPConf = WeltaRia.ProductConfigurations.Rectangle) AndAlso _
                    Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
                evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsImpact) Then
                        current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsImpact = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsLooseFrameOrSash) Then
                        current_Window.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_IsLooseFrameOrSash)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsLooseGlass) Then
                        current_Window.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsLooseGlass = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_IsLooseGlass)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_KVWPocketReplacement) Then
                        current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_KVWPocketReplacement = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
                End If
            End If

            ' Third alternative for a Transom over a Method_A base. Everything after the product
            ' types is the same as the two alternatives above.
            If Not (evaluateGeneratedIf) Then
                evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Transom) AndAlso (current_Window.iBasePType = WeltaRia.ProductTypes.Method_A) AndAlso _
                    (current_Window.iSeriesID = 37) AndAlso (current_Window.iPConf = WeltaRia.ProductConfigurations.Rectangle) AndAlso _
                    Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
                evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsImpact) Then
                        current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsImpact = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsLooseFrameOrSash) Then
                        current_Window.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_IsLooseFrameOrSash)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsLooseGlass) Then
                        current_Window.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsLooseGlass = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_IsLooseGlass)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_KVWPocketReplacement) Then
                        current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_KVWPocketReplacement = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
                End If
            End If

            ' Any of the three product pairings leads to the same deduct write.
            If (evaluateGeneratedIf) Then

#Region "WindQuest Mull Masters S-132"

                ' The table name is the only input to this lookup that varies. The unit and the
                ' remaining arguments are the same as in every other block.
                fInPriceLookupValue = DimensionalLookup(pmContainer.ContainingUnit, _
                    Nothing, _
                    DimensionSets.FlatWidthByHeight, _
                    False, _
                    WeltaRia.Data.RoundFirst.Height, _
                    "WindquestTransomInsDeduct-NonImpact", 0)
                fOutPriceLookupValue = fInPriceLookupValue
                ' Overwrites the deduct mod. Because of the series and impact tests, the two other
                ' deduct writes cannot also fire for this window.
                pmContainer.SetPriceModValue("Insulated Glass Deduct", fInPriceLookupValue)
                AddPricingHistory("Insulated Glass Deduct", fInPriceLookupValue, i, -1, -1, -1, _
                    "=", 86292, fOutPriceLookupValue, False)

#End Region

            End If

#End Region

#Region " GENERATED CODE BLOCK: if " ' ---------------------------------------------------------------------

            ' Six alternatives tried in order until one passes. The first three cover the same
            ' three product pairings as the previous block with not impact, loose frame and not
            ' KVWPocketReplacement, and have no glass test. The last three cover the same pairings
            ' with visible "No Glass", not impact and not KVWPocketReplacement.
            evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Method_A) AndAlso (current_Window.iBasePType = WeltaRia.ProductTypes.Method_A) AndAlso _
                (current_Window.iSeriesID = 37) AndAlso (current_Window.iPConf = WeltaRia.ProductConfigurations.Rectangle) AndAlso _
                Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsImpact) Then
                    current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsImpact = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_IsLooseFrame) Then
                    current_Window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_IsLooseFrame = False
                End If
                ' Loose frame must be True here, whereas the previous block required loose
                ' frame-or-sash to be False, so the two blocks use different cached conditions.
                evaluateGeneratedIf = (current_Window.CF_IsLooseFrame)
            End If
            If (evaluateGeneratedIf) Then
                If (current_Window.CFNotSet_KVWPocketReplacement) Then
                    current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                    current_Window.CFNotSet_KVWPocketReplacement = False
                End If
                evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
            End If

            ' Second pairing, Method_A over Stationary_Side, with the same loose-frame chain.
            If Not (evaluateGeneratedIf) Then
                evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Method_A) AndAlso (current_Window.iBasePType = WeltaRia.ProductTypes.Stationary_Side) AndAlso _
                    (current_Window.iSeriesID = 37) AndAlso (current_Window.iPConf = WeltaRia.ProductConfigurations.Rectangle) AndAlso _
                    Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsImpact) Then
                        current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsImpact = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsLooseFrame) Then
                        current_Window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsLooseFrame = False
                    End If
                    evaluateGeneratedIf = (current_Window.CF_IsLooseFrame)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_KVWPocketReplacement) Then
                        current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_KVWPocketReplacement = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
                End If
            End If

            ' Third pairing, Transom over Method_A, with the same loose-frame chain.
            If Not (evaluateGeneratedIf) Then
                evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Transom) AndAlso (current_Window.iBasePType = WeltaRia.ProductTypes.Method_A) AndAlso _
                    (current_Window.iSeriesID = 37) AndAlso (current_Window.iPConf = WeltaRia.ProductConfigurations.Rectangle) AndAlso _
                    Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsImpact) Then
                        current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsImpact = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsLooseFrame) Then
                        current_Window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsLooseFrame = False
                    End If
                    evaluateGeneratedIf = (current_Window.CF_IsLooseFrame)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_KVWPocketReplacement) Then
                        current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_KVWPocketReplacement = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
                End If
            End If

            ' Starts the glassless alternatives. These need "No Glass" as a visible answer and
            ' skip every loose-frame and loose-glass test.
            If Not (evaluateGeneratedIf) Then
                evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Method_A) AndAlso (current_Window.iBasePType = WeltaRia.ProductTypes.Method_A) AndAlso _
                    (current_Window.iSeriesID = 37) AndAlso (current_Window.iPConf = WeltaRia.ProductConfigurations.Rectangle) AndAlso _
                    Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
                ' A window with "Insulated" glass fails this test even when it is otherwise
                ' eligible. Such windows can only pass through the loose-frame alternatives above.
                evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsImpact) Then
                        current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsImpact = False
                    End If
                    ' Only impact and the pocket test remain in this chain, so a non-impact
                    ' glassless window of this pairing that is not a pocket replacement passes.
                    evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_KVWPocketReplacement) Then
                        current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_KVWPocketReplacement = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
                End If
            End If

            ' Glassless alternative for Method_A over Stationary_Side.
            If Not (evaluateGeneratedIf) Then
                evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Method_A) AndAlso (current_Window.iBasePType = WeltaRia.ProductTypes.Stationary_Side) AndAlso _
                    (current_Window.iSeriesID = 37) AndAlso (current_Window.iPConf = WeltaRia.ProductConfigurations.Rectangle) AndAlso _
                    Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
                evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsImpact) Then
                        current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsImpact = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_KVWPocketReplacement) Then
                        current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_KVWPocketReplacement = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
                End If
            End If

            ' Last glassless alternative, for Transom over Method_A. If it fails too, the window
            ' gets no adjustment from this block.
            If Not (evaluateGeneratedIf) Then
                evaluateGeneratedIf = (current_Window.iPType = WeltaRia.ProductTypes.Transom) AndAlso (current_Window.iBasePType = WeltaRia.ProductTypes.Method_A) AndAlso _
                    (current_Window.iSeriesID = 37) AndAlso (current_Window.iPConf = WeltaRia.ProductConfigurations.Rectangle) AndAlso _
                    Not (current_Window.QV17_Unit_NominalSizeAnswer = "Oversized")
                evaluateGeneratedIf = evaluateGeneratedIf AndAlso (current_Window.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(current_Window.Q23_Glass_Glass))
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_IsImpact) Then
                        current_Window.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_IsImpact = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_IsImpact)
                End If
                If (evaluateGeneratedIf) Then
                    If (current_Window.CFNotSet_KVWPocketReplacement) Then
                        current_Window.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID))
                        current_Window.CFNotSet_KVWPocketReplacement = False
                    End If
                    evaluateGeneratedIf = Not (current_Window.CF_KVWPocketReplacement)
                End If
            End If

            ' Adds the non-impact transom table amount to Base Price for any of the six
            ' alternatives. A window that also passed the first block gets both additions, applied
            ' in order.
            If (evaluateGeneratedIf) Then

#Region "WindQuest Mull Masters S-132"

                fInPriceLookupValue = DimensionalLookup(pmContainer.ContainingUnit, _
                    Nothing, _
                    DimensionSets.FlatWidthByHeight, _
                    False, _
                    WeltaRia.Data.RoundFirst.Height, _
                    "WindquestTransomInsDeduct-NonImpact", 0)
                fOutPriceLookupValue = fInPriceLookupValue
                ' Reads Base Price after any earlier additions for this window, so the total
                ' reflects them. For example, 287.5 after the first block plus a lookup of -5
                ' gives 282.5.
                fInPriceLookupValue += pmContainer.GetPriceModValue("Base Price")
                pmContainer.SetPriceModValue("Base Price", fInPriceLookupValue)
                ' Final history entry for the window. The loop then moves to the next index with a
                ' new container and window info.
                AddPricingHistory("Base Price", fInPriceLookupValue, i, -1, -1, -1, _
                    "+", 86293, fOutPriceLookupValue, False)

#End Region

            End If

#End Region

        Next

    End Sub


#End Region ' ----------------------------------------------------------------------------------------

End Class
