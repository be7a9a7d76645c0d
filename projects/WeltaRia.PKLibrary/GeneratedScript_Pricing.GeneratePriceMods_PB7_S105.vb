' Adds each unit's price book 7 "Hardware" price modifier from the unit's door hardware answer.
' For each unit index, the unit's price modifier container and window info are read, and the first
' window set holding the unit is found. The code then tries twelve condition chains in turn, one
' for each door hardware answer text. Each chain needs its answer to be chosen on a visible
' question, rejects units that pass the component-parts hardware, sill-only or loose-sash custom
' tests, and requires the sliding-door and three-wide tests and a failed vinyl test. The custom
' tests run through CustomCondition at most once per unit and are cached on the window info. When
' a chain passes, the answer's price under rule 1742 is looked up, added to the unit's existing
' Hardware amount, stored and recorded in the pricing history.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' lWinInfos, lGaInfos and m_lUnitPriceMods are all read at the same unit index iW, so each
    ''' must hold at least iWindowCount entries in the same unit order. lWsInfos must hold at least
    ''' iWindowsetCount entries. The price book ID comes from m_iPriceBookID, not from a parameter,
    ''' so it is whatever book RunPricing settled on before the rules ran.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S105( _
        ByVal iWindowCount As Integer, _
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
        'Pricebook 7

        'Sheet AL73
        '----------------------------------
        'Components and Accessories - Hardware
        '----------------------------------
        Dim iActualPrice As Single
        ' Both amounts are Single despite their prefix. iListPrice keeps the looked-up price on
        ' its own, before the unit's existing Hardware amount is added, so the history can show
        ' the rule's own contribution as its base value.
        Dim iListPrice As Single
        ' Passed as the RuleID argument of AddPricingHistory, so every history entry this method
        ' writes carries the same number whichever answer chain priced the unit.
        Const lRowIdx As Integer = 86499 'used for pricing history

        Dim iW As Integer
        Dim iWS As Integer
        Dim wsInfo As WindowSetInfo_PB7 = Nothing
        Dim wInfo As WindowInfo_PB7
        Dim pm As PriceModContainer
        ' Carries the result through every chain. Within a chain, each test runs only while the
        ' flag is still True, so the tests are ANDed together. Each later chain starts only while
        ' the flag is False and then overwrites it with its own first test. After the last chain,
        ' the flag is True exactly when one whole chain passed.
        Dim PriceMod1742_ConditionMet As Boolean

        ' With iWindowCount at 0 the loop body never runs, so no modifier or history entry is
        ' touched.
        For iW = 0 To iWindowCount - 1
            ' pm is the unit's own container. It goes into every CustomCondition parameter, so the
            ' custom tests see this unit, and it is also where the Hardware amount is read and
            ' stored.
            pm = m_lUnitPriceMods(iW)
            wInfo = lWinInfos(iW)
            Dim gaInfo As GrilleAppInfo_PB7 = lGaInfos(iW)

            'get information about the current window set
            'this'll just get us to the first window set the current window belongs to.
            For iWS = 0 To iWindowsetCount - 1
                ' The test compares window objects. The first window set in lWsInfos order that
                ' holds the unit wins, and Exit For stops the search there. When no set holds the
                ' unit, wsInfo is not reassigned and keeps what it held for the previous unit, or
                ' Nothing for the first unit.
                If lWsInfos(iWS).windowSet.Windows.Contains(wInfo.oWindow) Then
                    wsInfo = lWsInfos(iWS)
                    Exit For
                End If
            Next

            'Unit Price for Applicable Product Selected
            'Condition A
            PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
            ' Condition A needs the exact answer text and a visible question. IsVisible is False
            ' when the question is Nothing. VB string equality treats a Nothing answer as empty
            ' text, so a Nothing answer matches none of these literals and the chain stops here
            ' without calling any custom test.
            If PriceMod1742_ConditionMet Then
                ' CFNotSet_ True means the test has not yet run for this unit. The result is
                ' stored in the CF_ field before the flag is cleared, so any later chain that
                ' reaches the same test reads the stored value instead of calling CustomCondition
                ' again.
                If wInfo.CFNotSet_IsComponentPartsHardware Then
                    ' The name string selects which custom function the overriding script runs.
                    ' The base CustomCondition returns False for every name. With that base, the
                    ' hardware, sill-only and loose-sash exclusions all pass, but the sliding-door
                    ' test fails, so no chain can ever price a unit.
                    wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                ' This is an exclusion, so the result is negated. For example, when
                ' IsComponentPartsHardware comes back True, the flag becomes False, tests B to F
                ' are skipped, and the next chain is tried.
                PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
            End If
            'Condition B
            If PriceMod1742_ConditionMet Then
                ' The sill-only exclusion runs only for units that have already passed the
                ' hardware exclusion. Moving it earlier would change which CustomCondition calls
                ' are made, though not which units end up priced.
                If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                    wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
            End If
            'Condition C
            If PriceMod1742_ConditionMet Then
                ' The third exclusion, negated like the two before it. A loose-sash unit leaves
                ' the flag False, so the sliding-door, three-wide and vinyl tests are never called
                ' for it.
                If wInfo.CFNotSet_IsLooseSash Then
                    wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseSash = False
                End If
                PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
            End If
            'Condition D
            If PriceMod1742_ConditionMet Then
                If wInfo.CFNotSet_IsSlidingDoor Then
                    ' Each parameter object wraps pm and m_iPriceBookID. Its Window property
                    ' yields the container's unit, or that unit's parent window when the unit has
                    ' one.
                    wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' Unlike the three exclusions above, the sliding-door result is taken as it is, so
                ' only a unit the custom test calls a sliding door continues.
                PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
            End If
            'Condition E
            If PriceMod1742_ConditionMet Then
                If wInfo.CFNotSet_IsThreeWide Then
                    wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wInfo.CFNotSet_IsThreeWide = False
                End If
                ' Three-wide is also required as it is, not negated. A sliding door that is not
                ' three-wide stops the chain here, and the vinyl test is never called for it.
                PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
            End If
            'Condition F
            If PriceMod1742_ConditionMet Then
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                    wInfo.CFNotSet_IsVinyl = False
                End If
                ' Last test of the first chain. A unit with a visible "Multi-Point Prep" answer
                ' that passes the sill-only and loose-sash exclusions and the sliding-door,
                ' three-wide and vinyl tests is priced. Like every chain after it, this chain
                ' also excludes IsComponentPartsHardware.
                PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
            End If
            ' Only this chain adds a series test, and it puts the test first: a unit of series 29
            ' with "No Lock - No Prep" fails at A. Because each chain's answer text is different,
            ' at most one chain's answer test can hold for a unit. The order of the chains
            ' therefore changes how many answer comparisons run, not which units are priced.
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.iSeriesID <> 29 AndAlso wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "No Lock - No Prep" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    ' As in the first chain, every chain excludes units where
                    ' IsComponentPartsHardware holds.
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        ' For a unit to reach this point, chain 1 must have stopped at its answer
                        ' test. Whether CustomCondition runs here therefore depends only on
                        ' whether the unit's CFNotSet flag was already cleared before this method
                        ' ran.
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    ' This is the same required sliding-door test as in chain 1, taken without
                    ' negation, and it reads the cached value when the test has already run for
                    ' this unit.
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' From here on, every chain repeats chain 1's six tests and differs only in the answer
            ' text. An answer priced by this rule needs a matching block of this shape before the
            ' pricing step below.
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' The leading "#404 " is part of the compared text, so this chain and chain 1 match
            ' different answers even though both end in "Multi-Point Prep".
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Prep" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' Tried only when none of the chains above passed. This answer text is also the key of
            ' the price lookup below, so the rule's price table needs a row under exactly this
            ' text.
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Lock w/ Guts Only" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' "Allure Single Point Prep" is a separate answer from the "Allure Single Point Lock
            ' w/ Guts Only" answer tested just above, so each needs its own chain and its own
            ' price row.
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Prep" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' The tests after A follow the usual order: three negated exclusions, then sliding
            ' door, three-wide and not vinyl. Any test already run for this unit by an earlier
            ' chain is read from its CF_ field.
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "C Handle Single Point Prep" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' Like every chain except chain 2, this chain does not check the series, so every
            ' series is eligible as long as the answer and the custom tests pass.
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Prep" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' Tried only after the chains above have left the flag False. Its first test resets
            ' the flag, so an earlier chain's failure does not carry over into this one.
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Prep" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' When the answer matches but a custom test fails, the chains after this one still run
            ' their answer comparisons, but each fails at A, so no further CustomCondition calls
            ' are made for the unit.
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Prep" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' "Square Single Point Prep" and the last chain's "Square Single Point Lock w/ Guts
            ' Only" are both priced by the same rule ID, each under its own answer key.
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Prep" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' This is the last chain. If it also fails, the flag stays False and the unit gets no
            ' Hardware change or history entry in this pass.
            If Not (PriceMod1742_ConditionMet) Then
                'Condition A
                PriceMod1742_ConditionMet = (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Lock w/ Guts Only" AndAlso IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware))
                'Condition B
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsHardware Then
                        wInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsHardware)
                End If
                'Condition C
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsComponentPartsSillOnly Then
                        wInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsComponentPartsSillOnly)
                End If
                'Condition D
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsLooseSash Then
                        wInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseSash = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsLooseSash)
                End If
                'Condition E
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsSlidingDoor
                End If
                'Condition F
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsThreeWide Then
                        wInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsThreeWide = False
                    End If
                    PriceMod1742_ConditionMet = wInfo.CF_IsThreeWide
                End If
                'Condition G
                If PriceMod1742_ConditionMet Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pm, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    PriceMod1742_ConditionMet = Not (wInfo.CF_IsVinyl)
                End If
            End If
            ' Reached with the flag True only when one chain passed in full, so vAnswer below is
            ' always the answer that chain matched.
            If PriceMod1742_ConditionMet Then
                ' Read again from wInfo rather than from the chain, which works because only one
                ' answer text can have passed.
                Dim vAnswer As String = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                Dim vAnswerLID As String = String.Empty
                Dim strUDFFieldName As String = String.Empty
                ' The price is looked up by the rule ID "1742" (the number in the flag's name),
                ' the answer text and the price book that RunPricing chose. strUDFFieldName and
                ' vAnswerLID are both passed in empty.
                iActualPrice = DataAccess.LookupPricingAttr(strUDFFieldName, "1742", vAnswer, vAnswerLID, m_iPriceBookID)
                ' Taken before the addition below, so the history's base value is the looked-up
                ' price alone. For example, a lookup of 45 gives iListPrice = 45.
                iListPrice = iActualPrice
                ' GetPriceModValue returns 0 when pm has no "Hardware" modifier, so the price adds
                ' onto whatever earlier rules stored there. For example, an existing 10 plus the
                ' lookup of 45 gives 55.
                iActualPrice += pm.GetPriceModValue("Hardware")
                ' SetPriceModValue clamps the amount to the modifier's MinValue and MaxValue and
                ' marks it IsSet, which makes CopyPriceModsToCommon include it unless it is
                ' Temporary. When SetupPriceRules gave the unit no "Hardware" modifier, the call
                ' returns False and stores nothing, and that result is not checked here.
                pm.SetPriceModValue("Hardware", iActualPrice)
                ' The entry records iActualPrice as computed, before SetPriceModValue's clamp,
                ' under this unit's index iW. The sub-unit and mull indexes are -1 to mark a
                ' unit-level change, the operation is "+", the rule ID is lRowIdx and the base
                ' value is iListPrice. For example, with a MaxValue of 50 the modifier holds 50
                ' while the entry shows 55 on a base of 45.
                AddPricingHistory("Hardware", iActualPrice, iW, -1, -1, -1, "+", lRowIdx, iListPrice, False)
            End If

        Next

    End Sub

End Class
