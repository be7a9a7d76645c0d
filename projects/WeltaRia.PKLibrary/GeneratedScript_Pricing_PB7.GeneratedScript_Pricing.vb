' Computes hardware-related price modifiers for each of the first iWindowCount units and writes
' them into that unit's price-mod container. The modifiers are Hardware, Closer, Keyed Alike,
' Multi-Pt Special Height and Multi-Point Extension. For every unit, one method tests a fixed
' sequence of rules against the window's question answers and custom conditions. Each matching
' rule takes a value from DataAccess.LookupPricingAttr or from a named CustomValue. It then
' replaces ("="), adds to ("+") or multiplies ("x") a modifier and records the step through
' AddPricingHistory, so the order of the rules within a unit decides the final figures.
' CustomCondition results are kept on the window info object through paired CF_ and CFNotSet_
' fields, so later rules for the same window reuse them instead of calling again.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' lWinInfos, lGaInfos and m_lUnitPriceMods are all indexed by the same unit number, so each
    ''' must hold at least iWindowCount entries. lWsInfos must hold at least iWindowsetCount
    ''' entries. When iWindowCount is zero or negative, the loop body never runs and no container is
    ''' touched.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S98(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
                            ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, _
                            ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        Dim iUnit, iWindowSet As Integer

        ' In most rules nUnitPrice holds the rule's own contribution (a lookup value or a count),
        ' and nCalculatedValue holds the result written back to the container. Both are passed to
        ' AddPricingHistory, so the history shows the input and the outcome of each step.
        Dim nUnitPrice, nCalculatedValue As Single
        Dim pcUnitPriceMod As PriceModContainer
        ' sCurrentLookupValue is the answer used as the lookup key and sCurrentAttributeQuestion
        ' is the attribute passed to LookupPricingAttr. sCurrentLookupAnswer is reset to
        ' String.Empty before every lookup, so no text carries over from an earlier rule.
        Dim sCurrentLookupValue, sCurrentLookupAnswer, sCurrentAttributeQuestion As String
        ' Every rule follows the same shape. It seeds bAppliesToThisItem from a question test or a
        ' condition, then narrows it through clauses each guarded by If bAppliesToThisItem. An "If
        ' Not bAppliesToThisItem" block then tries an alternative chain, so a rule reads as an OR
        ' of AND chains.
        Dim bAppliesToThisItem As Boolean
        Dim piw As WindowInfo_PB7
        Dim pga As GrilleAppInfo_PB7
        ' iws is declared outside the unit loop and starts as Nothing. When no window set contains
        ' the current window, it keeps the set found for an earlier unit.
        Dim iws As WindowSetInfo_PB7 = Nothing

        ' Each unit is priced on its own; apart from iws, no local value is carried from one
        ' iteration to the next.
        For iUnit = 0 To iWindowCount - 1
            ' The container at the same index as the window. Values already in it on entry survive
            ' unless an "=" rule replaces them, and "+" and "x" rules build on them. It is also
            ' passed, with m_iPriceBookID, to every CustomCondition and CustomValue call for this
            ' unit.
            pcUnitPriceMod = m_lUnitPriceMods.Item(iUnit)
            piw = lWinInfos(iUnit)

            pga = lGaInfos(iUnit)

            'Set iws to the corresponding window set info
            For iWindowSet = 0 To iWindowsetCount - 1
                ' Takes the first window set whose Windows collection contains this window's
                ' oWindow. Exit For stops the search, so a window listed in two sets binds to the
                ' lower-index one.
                If lWsInfos(iWindowSet).windowSet.Windows.Contains(piw.oWindow) Then
                    iws = lWsInfos(iWindowSet)
                    Exit For
                End If
            Next

            '98 => Add dealer specified locks to entrance doors => Input= Map Code-6

            bAppliesToThisItem = (piw.QV112_HardwareAccessories_DoorHardwareAnswer = "2 Point Flushbolt Prep Apply Guts" AndAlso IsVisible(piw.Q112_HardwareAccessories_DoorHardware))
            ' First branch of the Hardware rule: the door hardware answer must be "2 Point
            ' Flushbolt Prep Apply Guts" on a question for which IsVisible returns True, and the
            ' unit must be an exterior door and a loose sash. AndAlso skips the IsVisible call
            ' when the answer text differs.
            If bAppliesToThisItem Then
                ' This pattern repeats for every condition. CustomCondition runs only while the
                ' CFNotSet_ flag is True; the result is stored in CF_ and the flag is cleared. Any
                ' later rule for this window then reads the stored value without another call.
                ' Clearing the flag without storing the result would leave later rules reading a
                ' stale CF_ value.
                If piw.CFNotSet_IsExteriorDoor Then
                    piw.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsExteriorDoor = False
                End If
                bAppliesToThisItem = piw.CF_IsExteriorDoor
            End If
            ' Because each clause sits inside If bAppliesToThisItem, a failed clause skips the
            ' remaining ones. Conditions further down a chain may therefore stay unevaluated and
            ' uncached for this window.
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsLooseSash Then
                    piw.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsLooseSash = False
                End If
                bAppliesToThisItem = piw.CF_IsLooseSash
            End If
            ' The alternative branch, tried only when the first failed: "Multi-Point Prep Apply
            ' Guts" with French hinged, inactive sash and loose sash all True. The loose sash
            ' result is reused if the first branch already evaluated it.
            If Not bAppliesToThisItem Then
                bAppliesToThisItem = (piw.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep Apply Guts" AndAlso IsVisible(piw.Q112_HardwareAccessories_DoorHardware))
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsFrenchHinged Then
                        piw.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsFrenchHinged = False
                    End If
                    bAppliesToThisItem = piw.CF_IsFrenchHinged
                End If
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsInactiveSash Then
                        piw.CF_IsInactiveSash = CustomCondition("IsInactiveSash", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsInactiveSash = False
                    End If
                    bAppliesToThisItem = piw.CF_IsInactiveSash
                End If
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsLooseSash Then
                        piw.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsLooseSash = False
                    End If
                    bAppliesToThisItem = piw.CF_IsLooseSash
                End If
            End If
            ' Hardware is set with "=", from a lookup keyed by the unit's pricing lookup answer
            ' (QV16), so any Hardware value already in the container is replaced. Since the
            ' operator is "=", the looked-up value is both the stored value and the unit price in
            ' the history.
            If bAppliesToThisItem Then 'Hardware - Swing Dr Sash Mpt Guts-2pt FB Guts 2017
                sCurrentLookupValue = piw.QV16_Unit_PricingLookupAnswer
                sCurrentLookupAnswer = String.Empty
                sCurrentAttributeQuestion = "Hardware - Swing Dr Sash Mpt Guts-2pt FB Guts 2017"
                nCalculatedValue = DataAccess.LookupPricingAttr(sCurrentAttributeQuestion, "0", sCurrentLookupValue, sCurrentLookupAnswer, m_iPriceBookID)
                nUnitPrice = nCalculatedValue
                pcUnitPriceMod.SetPriceModValue("Hardware", nCalculatedValue)
                AddPricingHistory("Hardware", nCalculatedValue, iUnit, , , , "=", 86076, nUnitPrice)
            End If

            ' This rule compares the same door hardware answer as the rule above against a
            ' different text. At most one of the two Hardware rules can therefore match a unit.
            ' This one also needs complete unit, Teutonic entrance door and vinyl to be True.
            bAppliesToThisItem = (piw.QV112_HardwareAccessories_DoorHardwareAnswer = "Von Duprin Hardware" AndAlso IsVisible(piw.Q112_HardwareAccessories_DoorHardware))
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsCompleteUnit Then
                    piw.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsCompleteUnit = False
                End If
                bAppliesToThisItem = piw.CF_IsCompleteUnit
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsTeutonicEntranceDoor Then
                    piw.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsTeutonicEntranceDoor = False
                End If
                bAppliesToThisItem = piw.CF_IsTeutonicEntranceDoor
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsVinyl Then
                    piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsVinyl = False
                End If
                bAppliesToThisItem = piw.CF_IsVinyl
            End If
            If bAppliesToThisItem Then 'Hardware - Vinyl Teutonic Entrance Door 2014
                ' Unlike the previous rule, the lookup key here is the door hardware answer itself
                ' rather than the pricing lookup answer.
                sCurrentLookupValue = piw.QV112_HardwareAccessories_DoorHardwareAnswer
                sCurrentLookupAnswer = String.Empty
                sCurrentAttributeQuestion = "Hardware - Vinyl Teutonic Entrance Door 2014"
                nCalculatedValue = DataAccess.LookupPricingAttr(sCurrentAttributeQuestion, "0", sCurrentLookupValue, sCurrentLookupAnswer, m_iPriceBookID)
                nUnitPrice = nCalculatedValue
                pcUnitPriceMod.SetPriceModValue("Hardware", nCalculatedValue)
                AddPricingHistory("Hardware", nCalculatedValue, iUnit, , , , "=", 86077, nUnitPrice)
            End If

            ' Closer rule with two branches that differ only in the answer text, "Heavy Duty
            ' Closer" or "Light Duty Closer". Each branch requires vinyl and Teutonic entrance
            ' door. The light duty branch reuses both cached results from the heavy duty branch
            ' when that branch reached them.
            bAppliesToThisItem = (piw.QV150_HardwareAccessories_CloserAnswer = "Heavy Duty Closer" AndAlso IsVisible(piw.Q150_HardwareAccessories_Closer))
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsVinyl Then
                    piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsVinyl = False
                End If
                bAppliesToThisItem = piw.CF_IsVinyl
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsTeutonicEntranceDoor Then
                    piw.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsTeutonicEntranceDoor = False
                End If
                bAppliesToThisItem = piw.CF_IsTeutonicEntranceDoor
            End If
            If Not bAppliesToThisItem Then
                bAppliesToThisItem = (piw.QV150_HardwareAccessories_CloserAnswer = "Light Duty Closer" AndAlso IsVisible(piw.Q150_HardwareAccessories_Closer))
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsVinyl Then
                        piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsVinyl = False
                    End If
                    bAppliesToThisItem = piw.CF_IsVinyl
                End If
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsTeutonicEntranceDoor Then
                        piw.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    bAppliesToThisItem = piw.CF_IsTeutonicEntranceDoor
                End If
            End If
            ' Sets Closer with "=", using the closer answer as the lookup key, so the heavy and
            ' light duty answers can price differently from the same attribute.
            If bAppliesToThisItem Then 'Hardware - Vinyl Teutonic Entrance Closer 2014
                sCurrentLookupValue = piw.QV150_HardwareAccessories_CloserAnswer
                sCurrentLookupAnswer = String.Empty
                sCurrentAttributeQuestion = "Hardware - Vinyl Teutonic Entrance Closer 2014"
                nCalculatedValue = DataAccess.LookupPricingAttr(sCurrentAttributeQuestion, "0", sCurrentLookupValue, sCurrentLookupAnswer, m_iPriceBookID)
                nUnitPrice = nCalculatedValue
                pcUnitPriceMod.SetPriceModValue("Closer", nCalculatedValue)
                AddPricingHistory("Closer", nCalculatedValue, iUnit, , , , "=", 86078, nUnitPrice)
            End If

            ' First Keyed Alike rule: vinyl units whose answer is "Keyed Alike Within Product
            ' Line". It adds to whatever Keyed Alike already holds.
            bAppliesToThisItem = (piw.QV151_HardwareAccessories_KeyedAlikeAnswer = "Keyed Alike Within Product Line" AndAlso IsVisible(piw.Q151_HardwareAccessories_KeyedAlike))
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsVinyl Then
                    piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsVinyl = False
                End If
                bAppliesToThisItem = piw.CF_IsVinyl
            End If
            If bAppliesToThisItem Then 'Hardware - Vinyl Swing-Sliding Door Key Alike 2014
                sCurrentLookupValue = piw.QV151_HardwareAccessories_KeyedAlikeAnswer
                sCurrentLookupAnswer = String.Empty
                sCurrentAttributeQuestion = "Hardware - Vinyl Swing-Sliding Door Key Alike 2014"
                nCalculatedValue = DataAccess.LookupPricingAttr(sCurrentAttributeQuestion, "0", sCurrentLookupValue, sCurrentLookupAnswer, m_iPriceBookID)
                nUnitPrice = nCalculatedValue
                ' This is a "+" step. For example, if the container holds 12 and the lookup
                ' returns 30, the rule stores 42, and the history logs 42 with a unit price of 30.
                nCalculatedValue += pcUnitPriceMod.GetPriceModValue("Keyed Alike")
                pcUnitPriceMod.SetPriceModValue("Keyed Alike", nCalculatedValue)
                AddPricingHistory("Keyed Alike", nCalculatedValue, iUnit, , , , "+", 86079, nUnitPrice)
            End If

            ' Mirrors the rule above for non-vinyl units and accepts three answers: within product
            ' line, across product lines, or keyed to customer key. Both rules read the same
            ' cached CF_IsVinyl and need opposite values, so at most one of them adds to a given
            ' unit.
            bAppliesToThisItem = (piw.QV151_HardwareAccessories_KeyedAlikeAnswer = "Keyed Alike Within Product Line" AndAlso IsVisible(piw.Q151_HardwareAccessories_KeyedAlike))
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsVinyl Then
                    piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsVinyl = False
                End If
                ' Note the negation: this chain passes only when the cached vinyl condition is
                ' False.
                bAppliesToThisItem = Not piw.CF_IsVinyl
            End If
            If Not bAppliesToThisItem Then
                bAppliesToThisItem = (piw.QV151_HardwareAccessories_KeyedAlikeAnswer = "Keyed Alike Across Product Lines" AndAlso IsVisible(piw.Q151_HardwareAccessories_KeyedAlike))
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsVinyl Then
                        piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsVinyl = False
                    End If
                    bAppliesToThisItem = Not piw.CF_IsVinyl
                End If
            End If
            If Not bAppliesToThisItem Then
                bAppliesToThisItem = (piw.QV151_HardwareAccessories_KeyedAlikeAnswer = "Keyed to Customer Key" AndAlso IsVisible(piw.Q151_HardwareAccessories_KeyedAlike))
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsVinyl Then
                        piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsVinyl = False
                    End If
                    bAppliesToThisItem = Not piw.CF_IsVinyl
                End If
            End If
            ' Same "+" arithmetic as the vinyl rule, but from a different attribute, so non-vinyl
            ' units are priced from their own table.
            If bAppliesToThisItem Then 'Hardware - Swing-Sliding Door Keyed Alike 2017
                sCurrentLookupValue = piw.QV151_HardwareAccessories_KeyedAlikeAnswer
                sCurrentLookupAnswer = String.Empty
                sCurrentAttributeQuestion = "Hardware - Swing-Sliding Door Keyed Alike 2017"
                nCalculatedValue = DataAccess.LookupPricingAttr(sCurrentAttributeQuestion, "0", sCurrentLookupValue, sCurrentLookupAnswer, m_iPriceBookID)
                nUnitPrice = nCalculatedValue
                nCalculatedValue += pcUnitPriceMod.GetPriceModValue("Keyed Alike")
                pcUnitPriceMod.SetPriceModValue("Keyed Alike", nCalculatedValue)
                AddPricingHistory("Keyed Alike", nCalculatedValue, iUnit, , , , "+", 86080, nUnitPrice)
            End If

            ' Component parts keyed alike: any of the three answers on question 152, combined with
            ' the stand-alone door handle sets condition. Each branch reuses that condition's
            ' cached result once the first branch has set it.
            bAppliesToThisItem = (piw.QV152_ComponentParts_KeyedAlikeAnswer = "Keyed Alike Within Product Line" AndAlso IsVisible(piw.Q152_ComponentParts_KeyedAlike))
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsStandAloneComponentPartsDoorHandleSets Then
                    piw.CF_IsStandAloneComponentPartsDoorHandleSets = CustomCondition("IsStandAloneComponentPartsDoorHandleSets", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsStandAloneComponentPartsDoorHandleSets = False
                End If
                bAppliesToThisItem = piw.CF_IsStandAloneComponentPartsDoorHandleSets
            End If
            If Not bAppliesToThisItem Then
                bAppliesToThisItem = (piw.QV152_ComponentParts_KeyedAlikeAnswer = "Keyed Alike Across Product Lines" AndAlso IsVisible(piw.Q152_ComponentParts_KeyedAlike))
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsStandAloneComponentPartsDoorHandleSets Then
                        piw.CF_IsStandAloneComponentPartsDoorHandleSets = CustomCondition("IsStandAloneComponentPartsDoorHandleSets", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsStandAloneComponentPartsDoorHandleSets = False
                    End If
                    bAppliesToThisItem = piw.CF_IsStandAloneComponentPartsDoorHandleSets
                End If
            End If
            If Not bAppliesToThisItem Then
                bAppliesToThisItem = (piw.QV152_ComponentParts_KeyedAlikeAnswer = "Keyed to Customer Key" AndAlso IsVisible(piw.Q152_ComponentParts_KeyedAlike))
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsStandAloneComponentPartsDoorHandleSets Then
                        piw.CF_IsStandAloneComponentPartsDoorHandleSets = CustomCondition("IsStandAloneComponentPartsDoorHandleSets", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsStandAloneComponentPartsDoorHandleSets = False
                    End If
                    bAppliesToThisItem = piw.CF_IsStandAloneComponentPartsDoorHandleSets
                End If
            End If
            ' Sets Keyed Alike from the ReturnDoorHandleSetKeyAlikePrice custom value, replacing
            ' whatever the two lookup rules above accumulated for this unit.
            If bAppliesToThisItem Then
                nCalculatedValue = CustomValue("ReturnDoorHandleSetKeyAlikePrice", New CustomPricingValueParam(pcUnitPriceMod, m_iPriceBookID))
                nUnitPrice = nCalculatedValue
                pcUnitPriceMod.SetPriceModValue("Keyed Alike", nCalculatedValue)
                AddPricingHistory("Keyed Alike", nCalculatedValue, iUnit, , , , "=", 86081, nUnitPrice)
            End If

            ' No question is tested here; the chain starts directly with the exterior door
            ' condition. The venting multiplier therefore depends only on exterior door and not
            ' French hinged.
            If piw.CFNotSet_IsExteriorDoor Then
                piw.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                piw.CFNotSet_IsExteriorDoor = False
            End If
            bAppliesToThisItem = piw.CF_IsExteriorDoor
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsFrenchHinged Then
                    piw.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsFrenchHinged = False
                End If
                bAppliesToThisItem = Not piw.CF_IsFrenchHinged
            End If
            ' This is an "x" step: the Keyed Alike total so far is multiplied by the count from
            ' ReturnNumberVenting. For example, 25 with a count of 2 stores 50, and the history
            ' logs 50 with a unit price of 2. A count of 0 clears the modifier. This step must
            ' stay after the rules that set or add to Keyed Alike.
            If bAppliesToThisItem Then
                nCalculatedValue = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(pcUnitPriceMod, m_iPriceBookID))
                nUnitPrice = nCalculatedValue
                nCalculatedValue *= pcUnitPriceMod.GetPriceModValue("Keyed Alike")
                pcUnitPriceMod.SetPriceModValue("Keyed Alike", nCalculatedValue)
                AddPricingHistory("Keyed Alike", nCalculatedValue, iUnit, , , , "x", 86082, nUnitPrice)
            End If

            ' Multi-point lock with "No" for half cylinder on inactive panel, both questions
            ' visible, on exterior French-hinged doors. The venting multiplier above requires not
            ' French hinged, so for one unit only one of the two can change Keyed Alike after the
            ' lookups.
            bAppliesToThisItem = (piw.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(piw.Q112_HardwareAccessories_DoorHardware))
            bAppliesToThisItem = (bAppliesToThisItem AndAlso piw.QV153_HardwareAccessories_HalfCylinderonInactivePanelAnswer = "No" AndAlso IsVisible(piw.Q153_HardwareAccessories_HalfCylinderonInactivePanel))
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsExteriorDoor Then
                    piw.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsExteriorDoor = False
                End If
                bAppliesToThisItem = piw.CF_IsExteriorDoor
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsFrenchHinged Then
                    piw.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsFrenchHinged = False
                End If
                bAppliesToThisItem = piw.CF_IsFrenchHinged
            End If
            ' Doubles the current Keyed Alike value in place, so 25 becomes 50. Here nUnitPrice
            ' holds the doubled total and nCalculatedValue copies it, so both values sent to the
            ' history are equal.
            If bAppliesToThisItem Then
                nUnitPrice = pcUnitPriceMod.GetPriceModValue("Keyed Alike")
                nUnitPrice *= 2
                nCalculatedValue = nUnitPrice
                pcUnitPriceMod.SetPriceModValue("Keyed Alike", nUnitPrice)
                AddPricingHistory("Keyed Alike", nUnitPrice, iUnit, , , , "=", 86083, nCalculatedValue)
            End If

            ' First branch of the special-height lookup: panel height at most 96, multi-point
            ' lock, not vinyl, not the remodel custom size exception, folding door or window, and
            ' custom height unit. A height of exactly 96 qualifies here, while the extension
            ' lookup further down needs more than 96.
            bAppliesToThisItem = piw.DV154_IndividualPanelHeightValue <= 96
            bAppliesToThisItem = (bAppliesToThisItem AndAlso piw.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(piw.Q112_HardwareAccessories_DoorHardware))
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsVinyl Then
                    piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsVinyl = False
                End If
                bAppliesToThisItem = Not piw.CF_IsVinyl
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                    piw.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                End If
                bAppliesToThisItem = Not piw.CF_IsRemodbyCustomSizeForPricingException
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsFoldingDoorOrWindow Then
                    piw.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bAppliesToThisItem = piw.CF_IsFoldingDoorOrWindow
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsCustomHeightUnit Then
                    piw.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsCustomHeightUnit = False
                End If
                bAppliesToThisItem = piw.CF_IsCustomHeightUnit
            End If
            ' Alternative branch: the same height and hardware test, then not VistaLuxeAL, not
            ' vinyl, pivot door and custom height unit. Any result cached by the first branch is
            ' reused.
            If Not bAppliesToThisItem Then
                bAppliesToThisItem = piw.DV154_IndividualPanelHeightValue <= 96
                bAppliesToThisItem = (bAppliesToThisItem AndAlso piw.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(piw.Q112_HardwareAccessories_DoorHardware))
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsVistaLuxeAL Then
                        piw.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bAppliesToThisItem = Not piw.CF_IsVistaLuxeAL
                End If
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsVinyl Then
                        piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsVinyl = False
                    End If
                    bAppliesToThisItem = Not piw.CF_IsVinyl
                End If
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsPivotDoor Then
                        piw.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsPivotDoor = False
                    End If
                    bAppliesToThisItem = piw.CF_IsPivotDoor
                End If
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsCustomHeightUnit Then
                        piw.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bAppliesToThisItem = piw.CF_IsCustomHeightUnit
                End If
            End If
            ' Adds the lookup value to Multi-Pt Special Height, keyed by the pricing lookup
            ' answer, using the same "+" arithmetic as the Keyed Alike rules.
            If bAppliesToThisItem Then 'Hardware - Multi-Pt Special Height 2017
                sCurrentLookupValue = piw.QV16_Unit_PricingLookupAnswer
                sCurrentLookupAnswer = String.Empty
                sCurrentAttributeQuestion = "Hardware - Multi-Pt Special Height 2017"
                nCalculatedValue = DataAccess.LookupPricingAttr(sCurrentAttributeQuestion, "0", sCurrentLookupValue, sCurrentLookupAnswer, m_iPriceBookID)
                nUnitPrice = nCalculatedValue
                nCalculatedValue += pcUnitPriceMod.GetPriceModValue("Multi-Pt Special Height")
                pcUnitPriceMod.SetPriceModValue("Multi-Pt Special Height", nCalculatedValue)
                AddPricingHistory("Multi-Pt Special Height", nCalculatedValue, iUnit, , , , "+", 86084, nUnitPrice)
            End If

            ' Custom-value rule for special height, with no height or hardware question. The first
            ' branch needs custom height, exterior door, not folding, not the remodel exception
            ' and not vinyl. The fallback needs custom height, pivot door, not vinyl and not
            ' VistaLuxeAL.
            If piw.CFNotSet_IsCustomHeightUnit Then
                piw.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                piw.CFNotSet_IsCustomHeightUnit = False
            End If
            bAppliesToThisItem = piw.CF_IsCustomHeightUnit
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsExteriorDoor Then
                    piw.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsExteriorDoor = False
                End If
                bAppliesToThisItem = piw.CF_IsExteriorDoor
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsFoldingDoorOrWindow Then
                    piw.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bAppliesToThisItem = Not piw.CF_IsFoldingDoorOrWindow
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                    piw.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                End If
                bAppliesToThisItem = Not piw.CF_IsRemodbyCustomSizeForPricingException
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsVinyl Then
                    piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsVinyl = False
                End If
                bAppliesToThisItem = Not piw.CF_IsVinyl
            End If
            ' CF_IsCustomHeightUnit was cached just above, so this branch reads the stored value
            ' instead of calling the condition again.
            If Not bAppliesToThisItem Then
                If piw.CFNotSet_IsCustomHeightUnit Then
                    piw.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsCustomHeightUnit = False
                End If
                bAppliesToThisItem = piw.CF_IsCustomHeightUnit
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsPivotDoor Then
                        piw.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsPivotDoor = False
                    End If
                    bAppliesToThisItem = piw.CF_IsPivotDoor
                End If
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsVinyl Then
                        piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsVinyl = False
                    End If
                    bAppliesToThisItem = Not piw.CF_IsVinyl
                End If
                If bAppliesToThisItem Then
                    If piw.CFNotSet_IsVistaLuxeAL Then
                        piw.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                        piw.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bAppliesToThisItem = Not piw.CF_IsVistaLuxeAL
                End If
            End If
            ' Replaces Multi-Pt Special Height with ReturnMultiPointSpecialHeightPrice, discarding
            ' anything the lookup rule added for this unit.
            If bAppliesToThisItem Then
                nCalculatedValue = CustomValue("ReturnMultiPointSpecialHeightPrice", New CustomPricingValueParam(pcUnitPriceMod, m_iPriceBookID))
                nUnitPrice = nCalculatedValue
                pcUnitPriceMod.SetPriceModValue("Multi-Pt Special Height", nCalculatedValue)
                AddPricingHistory("Multi-Pt Special Height", nCalculatedValue, iUnit, , , , "=", 86085, nUnitPrice)
            End If

            ' Multiplies Multi-Pt Special Height by the venting count for exterior,
            ' non-French-hinged doors outside the remodel custom size exception. For example, 40
            ' with a count of 3 gives 120. It must follow both rules that write this modifier.
            If piw.CFNotSet_IsExteriorDoor Then
                piw.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                piw.CFNotSet_IsExteriorDoor = False
            End If
            bAppliesToThisItem = piw.CF_IsExteriorDoor
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsFrenchHinged Then
                    piw.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsFrenchHinged = False
                End If
                bAppliesToThisItem = Not piw.CF_IsFrenchHinged
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                    piw.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                End If
                bAppliesToThisItem = Not piw.CF_IsRemodbyCustomSizeForPricingException
            End If
            If bAppliesToThisItem Then
                nCalculatedValue = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(pcUnitPriceMod, m_iPriceBookID))
                nUnitPrice = nCalculatedValue
                nCalculatedValue *= pcUnitPriceMod.GetPriceModValue("Multi-Pt Special Height")
                pcUnitPriceMod.SetPriceModValue("Multi-Pt Special Height", nCalculatedValue)
                AddPricingHistory("Multi-Pt Special Height", nCalculatedValue, iUnit, , , , "x", 86086, nUnitPrice)
            End If

            ' Extension lookup for panels taller than 96: multi-point lock, not vinyl, and folding
            ' door or window. It adds a value keyed by the pricing lookup answer to Multi-Point
            ' Extension.
            bAppliesToThisItem = piw.DV154_IndividualPanelHeightValue > 96
            bAppliesToThisItem = (bAppliesToThisItem AndAlso piw.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(piw.Q112_HardwareAccessories_DoorHardware))
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsVinyl Then
                    piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsVinyl = False
                End If
                bAppliesToThisItem = Not piw.CF_IsVinyl
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsFoldingDoorOrWindow Then
                    piw.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bAppliesToThisItem = piw.CF_IsFoldingDoorOrWindow
            End If
            If bAppliesToThisItem Then 'Hardware - Multi-Pt Extension Add over 8-0 Ht 2017
                sCurrentLookupValue = piw.QV16_Unit_PricingLookupAnswer
                sCurrentLookupAnswer = String.Empty
                sCurrentAttributeQuestion = "Hardware - Multi-Pt Extension Add over 8-0 Ht 2017"
                nCalculatedValue = DataAccess.LookupPricingAttr(sCurrentAttributeQuestion, "0", sCurrentLookupValue, sCurrentLookupAnswer, m_iPriceBookID)
                nUnitPrice = nCalculatedValue
                nCalculatedValue += pcUnitPriceMod.GetPriceModValue("Multi-Point Extension")
                pcUnitPriceMod.SetPriceModValue("Multi-Point Extension", nCalculatedValue)
                AddPricingHistory("Multi-Point Extension", nCalculatedValue, iUnit, , , , "+", 86087, nUnitPrice)
            End If

            ' Custom extension price for exterior, non-folding, non-vinyl doors, set with "=". The
            ' folding test here is the opposite of the one above on the same cached value, so the
            ' two extension price rules cannot both fire for a unit.
            If piw.CFNotSet_IsExteriorDoor Then
                piw.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                piw.CFNotSet_IsExteriorDoor = False
            End If
            bAppliesToThisItem = piw.CF_IsExteriorDoor
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsFoldingDoorOrWindow Then
                    piw.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bAppliesToThisItem = Not piw.CF_IsFoldingDoorOrWindow
            End If
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsVinyl Then
                    piw.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsVinyl = False
                End If
                bAppliesToThisItem = Not piw.CF_IsVinyl
            End If
            If bAppliesToThisItem Then
                ' ReturnMultiPointExtensionPrice supplies the value directly; no height test is
                ' made, so this rule can apply whatever the panel height.
                nCalculatedValue = CustomValue("ReturnMultiPointExtensionPrice", New CustomPricingValueParam(pcUnitPriceMod, m_iPriceBookID))
                nUnitPrice = nCalculatedValue
                pcUnitPriceMod.SetPriceModValue("Multi-Point Extension", nCalculatedValue)
                AddPricingHistory("Multi-Point Extension", nCalculatedValue, iUnit, , , , "=", 86088, nUnitPrice)
            End If

            ' The final step multiplies Multi-Point Extension by the venting count for exterior,
            ' non-French-hinged doors. It must stay last among the extension rules so that it
            ' scales the value they produced. For example, 15 with a count of 2 stores 30.
            If piw.CFNotSet_IsExteriorDoor Then
                piw.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                piw.CFNotSet_IsExteriorDoor = False
            End If
            bAppliesToThisItem = piw.CF_IsExteriorDoor
            If bAppliesToThisItem Then
                If piw.CFNotSet_IsFrenchHinged Then
                    piw.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pcUnitPriceMod, m_iPriceBookID))
                    piw.CFNotSet_IsFrenchHinged = False
                End If
                bAppliesToThisItem = Not piw.CF_IsFrenchHinged
            End If
            If bAppliesToThisItem Then
                nCalculatedValue = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(pcUnitPriceMod, m_iPriceBookID))
                nUnitPrice = nCalculatedValue
                nCalculatedValue *= pcUnitPriceMod.GetPriceModValue("Multi-Point Extension")
                pcUnitPriceMod.SetPriceModValue("Multi-Point Extension", nCalculatedValue)
                AddPricingHistory("Multi-Point Extension", nCalculatedValue, iUnit, , , , "x", 86089, nUnitPrice)
            End If

        Next iUnit
    End Sub

End Class
