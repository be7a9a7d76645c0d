' Applies hardware price rules to each unit in a pricing pass. For every window index it takes
' that unit's price-mod container and info record, tests each rule's answers and visibility
' checks, and writes amounts into named price mods such as Hardware, Coastal Hardware, Bypass
' Handle, Strikes and Hardware Channel. Custom yes/no conditions are computed on demand through
' CustomCondition and cached on the window info record as a CF_ value plus a CFNotSet_ flag, so
' later rules reuse the answer instead of recomputing it. Amounts come from CustomValue or
' DataAccess.LookupPricingAttr; each one is either added to or overwrites the stored mod and is
' logged through AddPricingHistory. The rules run in a fixed order, so overwriting and doubling
' rules depend on what earlier rules stored.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S111(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' sglBaseValue holds what a single rule contributes. sglValue holds the mod's resulting
        ' total, which is stored in the container and passed to the history together with the
        ' base.
        Dim sglValue As Single, sglBaseValue As Single
        Dim winGrilleAppInfo As GrilleAppInfo_PB8
        Dim strCat As String, strFlag As String, lstIndex As String
        ' bAnyCondition is shared by all rules. Each rule reassigns it before use, so a result
        ' never carries over from the previous rule.
        Dim bAnyCondition As Boolean
        Dim pmc As PriceModContainer
        Dim prevWindowInfo As WindowInfo_PB8

        Dim iWinIndex As Integer
        ' wsInfo is set to Nothing only once, before the loop. If no window set contains the
        ' current window, it keeps the set found for an earlier window.
        Dim wsInfo As WindowSetInfo_PB8 = Nothing

        ' Each pass prices one unit; rules inside the pass touch only that unit's container and
        ' info record.
        For iWinIndex = 0 To iWindowCount - 1

            ' The container at this index receives every mod value set below, and it is also
            ' handed to each custom condition and value so they can inspect the unit.
            pmc = CType(m_lUnitPriceMods.Item(iWinIndex), PriceModContainer)
            ' All cached custom-condition results for this unit live on this record, so every rule
            ' in this pass shares them.
            prevWindowInfo = lWinInfos(iWinIndex)
            winGrilleAppInfo = lGaInfos(iWinIndex)
            Dim iWSIndex As Integer
            ' Linear search for the first window set whose Windows collection contains this
            ' window's object; the search stops at the first match.
            For iWSIndex = 0 To iWindowsetCount - 1
                If lWsInfos(iWSIndex).windowSet.Windows.Contains(prevWindowInfo.oWindow) Then
                    wsInfo = lWsInfos(iWSIndex)
                    Exit For
                End If
            Next

            'Range End Pos 101 

            bAnyCondition = (prevWindowInfo.QV167_HardwareAccessories_OperatingHardwareAnswer = "Stainless Steel" AndAlso IsVisible(prevWindowInfo.Q167_HardwareAccessories_OperatingHardware))
            ' Rule: operating hardware answer "Stainless Steel" on a visible question, the unit
            ' not being component-parts hardware, and the unit not being vinyl. It adds the
            ' CustomValue result to Operating\Locking Hardware.
            If bAnyCondition Then
                ' Cache pattern used throughout: while the CFNotSet_ flag is True, the custom
                ' condition has not been evaluated for this record. It is computed once, stored in
                ' CF_, and the flag is cleared, so any later rule reads CF_ without calling
                ' CustomCondition again.
                If prevWindowInfo.CFNotSet_IsComponentPartsHardware Then
                    prevWindowInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                ' The check is inverted: the rule continues only when IsComponentPartsHardware is
                ' False.
                bAnyCondition = Not prevWindowInfo.CF_IsComponentPartsHardware
            End If
            ' This step is reached only if the earlier checks passed, so IsVinyl is computed here
            ' only for units that already qualify.
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsVinyl Then
                    prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsVinyl = False
                End If
                ' Inverted again: only non-vinyl units get this charge. The door-lock rules below
                ' require vinyl, so the same cached IsVinyl splits the two groups.
                bAnyCondition = Not prevWindowInfo.CF_IsVinyl
            End If
            If bAnyCondition Then

                ' Example: if CustomValue returns 25 and the container already holds 10 for this
                ' mod, sglValue becomes 35 and that total is stored.
                sglBaseValue = CustomValue("ReturnOperatingLockingHardwarePrice", New CustomPricingValueParam(pmc, m_iPriceBookID))
                sglValue = sglBaseValue
                sglValue += pmc.GetPriceModValue("Operating\Locking Hardware")
                pmc.SetPriceModValue("Operating\Locking Hardware", sglValue)
                ' "+" marks an additive change. The history receives the new total (35 in the
                ' example) and the contribution (25), along with this rule's own number.
                AddPricingHistory("Operating\Locking Hardware", sglValue, iWinIndex, -1, -1, -1, "+", 87427, sglBaseValue, False)

                '----End of  Positions within  Range: 101 to  101----
            End If

            'Range End Pos 112 

            bAnyCondition = (prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point w/o Keyed Cylinder" AndAlso IsVisible(prevWindowInfo.Q112_HardwareAccessories_DoorHardware))
            ' Door-hardware lock rule. Six alternatives are joined by OR: Dual Point without or
            ' with keyed cylinder, Single Point Lock with keyed cylinder in White, the same in
            ' Beige, Dual Point Prep, and Single Point Prep. Each alternative also requires a
            ' vinyl, sliding, two-wide unit.
            If bAnyCondition Then
                ' If an earlier rule already computed IsVinyl for this record, this block skips
                ' the call and reuses the cached value.
                If prevWindowInfo.CFNotSet_IsVinyl Then
                    prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsVinyl = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsVinyl
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                    prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsSlidingDoor = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsTwoWide Then
                    prevWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsTwoWide = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsTwoWide
            End If
            ' The next alternative is tried only when every earlier one failed. Once one passes,
            ' the remaining alternatives are skipped and bAnyCondition stays True.
            If Not bAnyCondition Then
                ' The door-hardware answer alone decides which alternative can match, because the
                ' answer can equal only one of these strings at a time.
                bAnyCondition = (prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point w/ Keyed Cylinder" AndAlso IsVisible(prevWindowInfo.Q112_HardwareAccessories_DoorHardware))
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsVinyl Then
                        prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsVinyl
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                        prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsTwoWide Then
                        prevWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsTwoWide
                End If
            End If
            If Not bAnyCondition Then
                bAnyCondition = (prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Keyed Cylinder" AndAlso IsVisible(prevWindowInfo.Q112_HardwareAccessories_DoorHardware))
                ' Single Point Lock with a keyed cylinder also needs the hardware color answer
                ' "White" on a visible color question. The next alternative accepts "Beige", and
                ' any other color matches neither, so no charge is added.
                bAnyCondition = (bAnyCondition AndAlso prevWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer = "White" AndAlso IsVisible(prevWindowInfo.Q107_HardwareAccessories_HardwareColor))
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsVinyl Then
                        prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsVinyl
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                        prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsTwoWide Then
                        prevWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsTwoWide
                End If
            End If
            If Not bAnyCondition Then
                bAnyCondition = (prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Keyed Cylinder" AndAlso IsVisible(prevWindowInfo.Q112_HardwareAccessories_DoorHardware))
                ' Same as the White alternative but for Beige. The door-hardware answer is tested
                ' again because bAnyCondition was overwritten by the failed branch above.
                bAnyCondition = (bAnyCondition AndAlso prevWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Beige" AndAlso IsVisible(prevWindowInfo.Q107_HardwareAccessories_HardwareColor))
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsVinyl Then
                        prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsVinyl
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                        prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsTwoWide Then
                        prevWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsTwoWide
                End If
            End If
            If Not bAnyCondition Then
                ' The Prep variants need no color check, only the vinyl, sliding and two-wide
                ' conditions.
                bAnyCondition = (prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Prep w/ Keyed Cylinder" AndAlso IsVisible(prevWindowInfo.Q112_HardwareAccessories_DoorHardware))
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsVinyl Then
                        prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsVinyl
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                        prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsTwoWide Then
                        prevWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsTwoWide
                End If
            End If
            If Not bAnyCondition Then
                bAnyCondition = (prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep w/ Keyed Cylinder" AndAlso IsVisible(prevWindowInfo.Q112_HardwareAccessories_DoorHardware))
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsVinyl Then
                        prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsVinyl
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                        prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsTwoWide Then
                        prevWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsTwoWide
                End If
            End If
            ' Reached when any of the six alternatives passed. The price comes from a table lookup
            ' and not from a custom value.
            If bAnyCondition Then

                ' For this table, the category is the door-hardware answer text and the index is
                ' the series ID converted to text.
                strCat = prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                lstIndex = CStr(prevWindowInfo.iSeriesID)
                strFlag = "Hardware - Vinyl Sliding Patio Lock 2014"
                sglBaseValue = DataAccess.LookupPricingAttr(strFlag, "0", strCat, lstIndex, m_iPriceBookID)

                sglValue = sglBaseValue
                ' Additive: the lookup amount is added on top of any Hardware value already
                ' present, including amounts from earlier rules.
                sglValue += pmc.GetPriceModValue("Hardware")
                pmc.SetPriceModValue("Hardware", sglValue)
                ' Example: a lookup of 40 with 15 already in Hardware stores and logs 55, with
                ' base 40.
                AddPricingHistory("Hardware", sglValue, iWinIndex, -1, -1, -1, "+", 87428, sglBaseValue, False)

                '----End of  Positions within  Range: 112 to  112----
            End If

            'Range End Pos 113 

            bAnyCondition = (prevWindowInfo.iSeriesID = 32 AndAlso prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point w/ Keyed Cylinder" AndAlso IsVisible(prevWindowInfo.Q112_HardwareAccessories_DoorHardware))
            ' Series 32 lock rule for four-wide sliding doors. It has two alternatives, Dual Point
            ' with keyed cylinder and Dual Point Prep with keyed cylinder; neither checks IsVinyl.
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                    prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsSlidingDoor = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsFourWide Then
                    prevWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsFourWide = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsFourWide
            End If
            ' Tried only when the first alternative failed; it repeats the series, sliding and
            ' four-wide checks for the Prep answer.
            If Not bAnyCondition Then
                bAnyCondition = (prevWindowInfo.iSeriesID = 32 AndAlso prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Prep w/ Keyed Cylinder" AndAlso IsVisible(prevWindowInfo.Q112_HardwareAccessories_DoorHardware))
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                        prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsFourWide Then
                        prevWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsFourWide
                End If
            End If
            If bAnyCondition Then

                ' The keys are swapped compared with the two-wide lock table: here the category is
                ' the series ID and the index is the door-hardware answer. Swapping them back
                ' would look up the wrong cell.
                strCat = CStr(prevWindowInfo.iSeriesID)
                lstIndex = prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                strFlag = "Hardware - Vinyl Sliding Door Lock (4wd) 2014"
                sglBaseValue = DataAccess.LookupPricingAttr(strFlag, "0", strCat, lstIndex, m_iPriceBookID)

                sglValue = sglBaseValue
                ' Overwrites Hardware instead of adding to it, so any Hardware total built up to
                ' this point is replaced by the lookup value, and the history records "=".
                pmc.SetPriceModValue("Hardware", sglValue)
                AddPricingHistory("Hardware", sglValue, iWinIndex, -1, -1, -1, "=", 87429, sglBaseValue, False)

                '----End of  Positions within  Range: 113 to  113----
            End If

            'Range End Pos 114 

            If prevWindowInfo.CFNotSet_IsTwoWide Then
                ' Unlike most rules, this one starts from a custom condition with no answer test
                ' in front. IsTwoWide is therefore evaluated for every unit whose flag is still
                ' set.
                prevWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                prevWindowInfo.CFNotSet_IsTwoWide = False
            End If
            bAnyCondition = prevWindowInfo.CF_IsTwoWide
            ' The handle-color condition is computed only for two-wide units. It then decides
            ' whether a handle-color charge applies.
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_PriceVinylSlidingDoorHandleColor Then
                    prevWindowInfo.CF_PriceVinylSlidingDoorHandleColor = CustomCondition("PriceVinylSlidingDoorHandleColor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_PriceVinylSlidingDoorHandleColor = False
                End If
                bAnyCondition = prevWindowInfo.CF_PriceVinylSlidingDoorHandleColor
            End If
            If bAnyCondition Then

                ' The lookup uses the series ID as category and the hardware color answer as
                ' index.
                strCat = CStr(prevWindowInfo.iSeriesID)
                lstIndex = prevWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer
                strFlag = "Hardware - Vinyl Sliding Door Handle Color 2014"
                sglBaseValue = DataAccess.LookupPricingAttr(strFlag, "0", strCat, lstIndex, m_iPriceBookID)

                sglValue = sglBaseValue
                ' Additive: the handle-color amount joins any lock amount already in Hardware.
                sglValue += pmc.GetPriceModValue("Hardware")
                pmc.SetPriceModValue("Hardware", sglValue)
                AddPricingHistory("Hardware", sglValue, iWinIndex, -1, -1, -1, "+", 87430, sglBaseValue, False)

                '----End of  Positions within  Range: 114 to  114----
            End If

            'Range End Pos 115 

            If prevWindowInfo.CFNotSet_IsFourWide Then
                ' IsFourWide is evaluated unconditionally here, so every unit has it cached after
                ' this point, and the four-wide rules below reuse it.
                prevWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                prevWindowInfo.CFNotSet_IsFourWide = False
            End If
            bAnyCondition = prevWindowInfo.CF_IsFourWide
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_PriceVinylSlidingDoorHandleColor Then
                    prevWindowInfo.CF_PriceVinylSlidingDoorHandleColor = CustomCondition("PriceVinylSlidingDoorHandleColor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_PriceVinylSlidingDoorHandleColor = False
                End If
                bAnyCondition = prevWindowInfo.CF_PriceVinylSlidingDoorHandleColor
            End If
            If bAnyCondition Then

                strCat = CStr(prevWindowInfo.iSeriesID)
                lstIndex = prevWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer
                strFlag = "Hardware - Vinyl Sliding Door Handle Color 2014"
                ' Four-wide units are charged twice the single handle-color amount from the same
                ' table. Example: a lookup of 15 gives a base of 30, which is added to Hardware.
                sglBaseValue = DataAccess.LookupPricingAttr(strFlag, "0", strCat, lstIndex, m_iPriceBookID) * 2

                sglValue = sglBaseValue
                sglValue += pmc.GetPriceModValue("Hardware")
                pmc.SetPriceModValue("Hardware", sglValue)
                ' The doubled amount is logged as the base, not the raw table value.
                AddPricingHistory("Hardware", sglValue, iWinIndex, -1, -1, -1, "+", 87431, sglBaseValue, False)

                '----End of  Positions within  Range: 115 to  115----
            End If

            'Range End Pos 123 

            bAnyCondition = (prevWindowInfo.iSeriesID <> 37 AndAlso prevWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer = "Yes" AndAlso IsVisible(prevWindowInfo.Q136_HardwareAccessories_CoastalHardware))
            ' Two-wide coastal hardware rule. The series must not be 37, the coastal answer must
            ' be "Yes" or "Yes - Rollers Only", and the unit must be non-component-parts, sliding,
            ' two-wide and vinyl.
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsComponentPartsHardware Then
                    prevWindowInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                ' Inverted check: the rule continues only for units that are not component-parts
                ' hardware.
                bAnyCondition = Not prevWindowInfo.CF_IsComponentPartsHardware
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                    prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsSlidingDoor = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsTwoWide Then
                    prevWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsTwoWide = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsTwoWide
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsVinyl Then
                    prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsVinyl = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsVinyl
            End If
            ' Second alternative for "Yes - Rollers Only". It repeats the same four custom
            ' conditions, and these now come from the cache filled by the first alternative.
            If Not bAnyCondition Then
                bAnyCondition = (prevWindowInfo.iSeriesID <> 37 AndAlso prevWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer = "Yes - Rollers Only" AndAlso IsVisible(prevWindowInfo.Q136_HardwareAccessories_CoastalHardware))
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsComponentPartsHardware Then
                        prevWindowInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bAnyCondition = Not prevWindowInfo.CF_IsComponentPartsHardware
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                        prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsTwoWide Then
                        prevWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsTwoWide = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsTwoWide
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsVinyl Then
                        prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsVinyl
                End If
            End If
            If bAnyCondition Then

                ' The lookup uses the unit's pricing lookup answer as category and the coastal
                ' answer as index, so "Yes" and "Yes - Rollers Only" price from different cells.
                strCat = prevWindowInfo.QV16_Unit_PricingLookupAnswer
                lstIndex = prevWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer
                strFlag = "Hardware - Vinyl Sliding Dr 2wd Coastal Hrdw 2014"
                sglBaseValue = DataAccess.LookupPricingAttr(strFlag, "0", strCat, lstIndex, m_iPriceBookID)

                sglValue = sglBaseValue
                ' Additive into Coastal Hardware. The four-wide rule below writes the same mod the
                ' same way.
                sglValue += pmc.GetPriceModValue("Coastal Hardware")
                pmc.SetPriceModValue("Coastal Hardware", sglValue)
                AddPricingHistory("Coastal Hardware", sglValue, iWinIndex, -1, -1, -1, "+", 87432, sglBaseValue, False)

                '----End of  Positions within  Range: 123 to  123----
            End If

            'Range End Pos 124 

            bAnyCondition = (prevWindowInfo.iSeriesID <> 37 AndAlso prevWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer = "Yes" AndAlso IsVisible(prevWindowInfo.Q136_HardwareAccessories_CoastalHardware))
            ' Four-wide twin of the coastal rule above. The checks run in a different order, but
            ' because each result is cached per record, the outcome does not depend on that order.
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsComponentPartsHardware Then
                    prevWindowInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsComponentPartsHardware = False
                End If
                bAnyCondition = Not prevWindowInfo.CF_IsComponentPartsHardware
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsFourWide Then
                    prevWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsFourWide = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsFourWide
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                    prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsSlidingDoor = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsVinyl Then
                    prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsVinyl = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsVinyl
            End If
            ' The "Yes - Rollers Only" alternative of the four-wide coastal rule, tried only if
            ' the "Yes" alternative failed.
            If Not bAnyCondition Then
                bAnyCondition = (prevWindowInfo.iSeriesID <> 37 AndAlso prevWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer = "Yes - Rollers Only" AndAlso IsVisible(prevWindowInfo.Q136_HardwareAccessories_CoastalHardware))
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsComponentPartsHardware Then
                        prevWindowInfo.CF_IsComponentPartsHardware = CustomCondition("IsComponentPartsHardware", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    bAnyCondition = Not prevWindowInfo.CF_IsComponentPartsHardware
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsFourWide Then
                        prevWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsFourWide
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                        prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsVinyl Then
                        prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsVinyl
                End If
            End If
            If bAnyCondition Then

                strCat = prevWindowInfo.QV16_Unit_PricingLookupAnswer
                lstIndex = prevWindowInfo.QV136_HardwareAccessories_CoastalHardwareAnswer
                strFlag = "Hardware - Vinyl Sliding Dr 4wd Coastal Hrdw 2014"
                ' Same keys as the two-wide coastal lookup but from the four-wide table.
                sglBaseValue = DataAccess.LookupPricingAttr(strFlag, "0", strCat, lstIndex, m_iPriceBookID)

                sglValue = sglBaseValue
                sglValue += pmc.GetPriceModValue("Coastal Hardware")
                pmc.SetPriceModValue("Coastal Hardware", sglValue)
                AddPricingHistory("Coastal Hardware", sglValue, iWinIndex, -1, -1, -1, "+", 87433, sglBaseValue, False)

                '----End of  Positions within  Range: 124 to  124----
            End If

            'Range End Pos 156 

            bAnyCondition = (prevWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer = "Yes" AndAlso IsVisible(prevWindowInfo.Q168_HardwareAccessories_BypassHandle))
            ' Bypass handle rule: the bypass answer must be "Yes" on a visible question, with no
            ' custom conditions.
            If bAnyCondition Then

                strCat = prevWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer
                ' This table has no index dimension, so an empty index is passed and the category
                ' is the bypass answer itself.
                lstIndex = String.Empty
                strFlag = "Hardware - Vinyl Sliding Patio Bypass Handle 2014"
                sglBaseValue = DataAccess.LookupPricingAttr(strFlag, "0", strCat, lstIndex, m_iPriceBookID)

                sglValue = sglBaseValue
                ' Overwrites Bypass Handle, so any earlier value for this mod is discarded and the
                ' history records "=".
                pmc.SetPriceModValue("Bypass Handle", sglValue)
                AddPricingHistory("Bypass Handle", sglValue, iWinIndex, -1, -1, -1, "=", 87434, sglBaseValue, False)

                '----End of  Positions within  Range: 156 to  156----
            End If

            'Range End Pos 156 

            bAnyCondition = (prevWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer = "Yes" AndAlso IsVisible(prevWindowInfo.Q168_HardwareAccessories_BypassHandle))
            ' Its condition contains the previous rule's condition, so whenever this rule runs,
            ' the previous one has just stored the lookup value into Bypass Handle.
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsFourWide Then
                    prevWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsFourWide = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsFourWide
            End If
            If bAnyCondition Then

                ' Reads back the value stored just above and doubles it for four-wide units.
                ' Example: a lookup of 40 is stored, then replaced by 80. Moving this rule before
                ' the previous one would double a stale value.
                sglBaseValue = pmc.GetPriceModValue("Bypass Handle")
                sglBaseValue *= 2
                sglValue = sglBaseValue
                pmc.SetPriceModValue("Bypass Handle", sglValue)
                ' The doubled figure is logged as both the total and the base, with "=" because it
                ' replaces the stored value.
                AddPricingHistory("Bypass Handle", sglValue, iWinIndex, -1, -1, -1, "=", 87435, sglBaseValue, False)

                '----End of  Positions within  Range: 156 to  156----
            End If

            'Range End Pos 157 

            bAnyCondition = (prevWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer = "Yes" AndAlso IsVisible(prevWindowInfo.Q168_HardwareAccessories_BypassHandle))
            ' Bypass finish applies only when the bypass handle is "Yes" and the exterior coating
            ' answer is also "Yes", both on visible questions.
            bAnyCondition = (bAnyCondition AndAlso prevWindowInfo.QV169_SpeciesFinishColor_ExteriorCoatingAnswer = "Yes" AndAlso IsVisible(prevWindowInfo.Q169_SpeciesFinishColor_ExteriorCoating))
            If bAnyCondition Then

                ' This lookup uses the unit's pricing lookup answer as category and an empty
                ' index.
                strCat = prevWindowInfo.QV16_Unit_PricingLookupAnswer
                lstIndex = String.Empty
                strFlag = "Hardware - Vinyl Sliding Patio Bypass Finish 2014"
                sglBaseValue = DataAccess.LookupPricingAttr(strFlag, "0", strCat, lstIndex, m_iPriceBookID)

                sglValue = sglBaseValue
                ' Overwrites Bypass Handle Finish, separately from the handle price itself.
                pmc.SetPriceModValue("Bypass Handle Finish", sglValue)
                AddPricingHistory("Bypass Handle Finish", sglValue, iWinIndex, -1, -1, -1, "=", 87436, sglBaseValue, False)

                '----End of  Positions within  Range: 157 to  157----
            End If

            'Range End Pos 157 

            bAnyCondition = (prevWindowInfo.QV168_HardwareAccessories_BypassHandleAnswer = "Yes" AndAlso IsVisible(prevWindowInfo.Q168_HardwareAccessories_BypassHandle))
            bAnyCondition = (bAnyCondition AndAlso prevWindowInfo.QV169_SpeciesFinishColor_ExteriorCoatingAnswer = "Yes" AndAlso IsVisible(prevWindowInfo.Q169_SpeciesFinishColor_ExteriorCoating))
            ' Repeats the finish condition and adds the four-wide check, so the value it reads
            ' back is always the one stored by the previous rule.
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsFourWide Then
                    prevWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsFourWide = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsFourWide
            End If
            If bAnyCondition Then

                ' Doubles the stored finish amount for four-wide units. Example: 12 becomes 24.
                sglBaseValue = pmc.GetPriceModValue("Bypass Handle Finish")
                sglBaseValue *= 2
                sglValue = sglBaseValue
                pmc.SetPriceModValue("Bypass Handle Finish", sglValue)
                AddPricingHistory("Bypass Handle Finish", sglValue, iWinIndex, -1, -1, -1, "=", 87437, sglBaseValue, False)

                '----End of  Positions within  Range: 157 to  157----
            End If

            'Range End Pos 193 

            bAnyCondition = (prevWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(prevWindowInfo.Q112_HardwareAccessories_DoorHardware))
            ' Strike rule: door hardware "Multi-Point Prep" and new-strikes answer "Bright Brass",
            ' both on visible questions, and then a loose-astragal, sliding, non-vinyl unit.
            bAnyCondition = (bAnyCondition AndAlso prevWindowInfo.QV165_HardwareAccessories_ApplyNewStrikesAnswer = "Bright Brass" AndAlso IsVisible(prevWindowInfo.Q165_HardwareAccessories_ApplyNewStrikes))
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsLooseAstragal Then
                    prevWindowInfo.CF_IsLooseAstragal = CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsLooseAstragal = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsLooseAstragal
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsSlidingDoor Then
                    prevWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsSlidingDoor = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsSlidingDoor
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsVinyl Then
                    prevWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsVinyl = False
                End If
                ' Inverted: only non-vinyl units qualify. Any vinyl unit stops here even if every
                ' other check passed.
                bAnyCondition = Not prevWindowInfo.CF_IsVinyl
            End If
            If bAnyCondition Then

                ' The strike answer is the category and no index is used.
                strCat = prevWindowInfo.QV165_HardwareAccessories_ApplyNewStrikesAnswer
                lstIndex = String.Empty
                strFlag = "Hardware - GA Astragal Strike Mpt 2017"
                sglBaseValue = DataAccess.LookupPricingAttr(strFlag, "0", strCat, lstIndex, m_iPriceBookID)

                sglValue = sglBaseValue
                ' Overwrites Strikes with the looked-up amount instead of adding to it.
                pmc.SetPriceModValue("Strikes", sglValue)
                AddPricingHistory("Strikes", sglValue, iWinIndex, -1, -1, -1, "=", 87438, sglBaseValue, False)

                '----End of  Positions within  Range: 193 to  193----
            End If

            'Range End Pos 203 

            If prevWindowInfo.CFNotSet_IsLiftandSlide Then
                ' IsLiftandSlide is evaluated for every unit, with no answer test in front of it.
                prevWindowInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                prevWindowInfo.CFNotSet_IsLiftandSlide = False
            End If
            bAnyCondition = prevWindowInfo.CF_IsLiftandSlide
            If bAnyCondition Then

                ' For lift-and-slide units, the CustomValue result replaces Hardware outright.
                ' This discards every Hardware amount set or added by the lock and handle rules
                ' above, so this rule must stay after them to have the final say.
                sglBaseValue = CustomValue("ReturnLSUnitHardwarePrice", New CustomPricingValueParam(pmc, m_iPriceBookID))
                sglValue = sglBaseValue
                pmc.SetPriceModValue("Hardware", sglValue)
                ' Logged with "=" because the total equals the base.
                AddPricingHistory("Hardware", sglValue, iWinIndex, -1, -1, -1, "=", 87439, sglBaseValue, False)

                '----End of  Positions within  Range: 203 to  203----
            End If

            'Range End Pos 204 

            bAnyCondition = (prevWindowInfo.QV170_HardwareAccessories_ApplyHardwareChannelAnswer = "Yes" AndAlso IsVisible(prevWindowInfo.Q170_HardwareAccessories_ApplyHardwareChannel))
            ' Hardware channel rule. It needs a visible "Yes" to Apply Hardware Channel and a
            ' lift-and-slide, loose-sash unit, plus either IsSUAll being False or the unit being
            ' one-wide.
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsLiftandSlide Then
                    prevWindowInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsLiftandSlide = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsLiftandSlide
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsLooseSash Then
                    prevWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsLooseSash = False
                End If
                bAnyCondition = prevWindowInfo.CF_IsLooseSash
            End If
            If bAnyCondition Then
                If prevWindowInfo.CFNotSet_IsSUAll Then
                    prevWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    prevWindowInfo.CFNotSet_IsSUAll = False
                End If
                ' Inverted: the first alternative passes only when IsSUAll is False.
                bAnyCondition = Not prevWindowInfo.CF_IsSUAll
            End If
            If Not bAnyCondition Then
                ' The second alternative covers units where IsSUAll was True (or an earlier check
                ' failed). The shared checks are re-tested from the cache, and then IsOneWide
                ' decides.
                bAnyCondition = (prevWindowInfo.QV170_HardwareAccessories_ApplyHardwareChannelAnswer = "Yes" AndAlso IsVisible(prevWindowInfo.Q170_HardwareAccessories_ApplyHardwareChannel))
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsLiftandSlide Then
                        prevWindowInfo.CF_IsLiftandSlide = CustomCondition("IsLiftandSlide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsLiftandSlide = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsLiftandSlide
                End If
                If bAnyCondition Then
                    If prevWindowInfo.CFNotSet_IsLooseSash Then
                        prevWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsLooseSash
                End If
                If bAnyCondition Then
                    ' IsOneWide is computed only for units that reached this step, so many units
                    ' never evaluate it.
                    If prevWindowInfo.CFNotSet_IsOneWide Then
                        prevWindowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        prevWindowInfo.CFNotSet_IsOneWide = False
                    End If
                    bAnyCondition = prevWindowInfo.CF_IsOneWide
                End If
            End If
            If bAnyCondition Then

                ' Price comes from a custom value, not a table, and overwrites Hardware Channel
                ' for this unit.
                sglBaseValue = CustomValue("ReturnLSPanelHardwareChannelPrice", New CustomPricingValueParam(pmc, m_iPriceBookID))
                sglValue = sglBaseValue
                pmc.SetPriceModValue("Hardware Channel", sglValue)
                ' The history records "=" with the custom value as both total and base.
                AddPricingHistory("Hardware Channel", sglValue, iWinIndex, -1, -1, -1, "=", 87440, sglBaseValue, False)

                '----End of  Positions within  Range: 204 to  204----
            End If

        Next iWinIndex

    End Sub

End Class
