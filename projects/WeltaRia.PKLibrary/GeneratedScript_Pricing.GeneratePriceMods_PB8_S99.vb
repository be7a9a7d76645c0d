' Applies a fixed sequence of hardware pricing rules to each unit and writes the results into that
' unit's price-mod container, logging every write through AddPricingHistory. For each unit index,
' every rule builds one Boolean from question answers, question visibility and named custom
' conditions. When that Boolean is true, the rule sets, adds to or multiplies a named price-mod
' value ("Hardware", "Closer", "Keyed Alike", "Multi-Pt Special Height", "Multi-Point Extension").
' Custom conditions are cached on the WindowInfo_PB8 object through paired CF_ and CFNotSet_
' fields, so each one is computed at most once per unit and later rules reuse the answer. Rules
' run in source order, and several depend on that order because they add to, overwrite or multiply
' values that rules above them wrote.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region " PriceMod Scripts "

    ''' <summary>
    ''' Each unit position w indexes m_lUnitPriceMods, lWinInfos and lGaInfos together, so all three
    ''' must hold at least iWindowCount entries in the same order. The windowset scan reads lWsInfos
    ''' from 0 to iWindowsetCount - 1, so that array must be at least that long.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S99(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' Declared outside the unit loop, so it is not reset between units. When no windowset
        ' contains the current window, it still holds the match from an earlier unit, or Nothing
        ' if no unit has matched yet.
        Dim o_Wind As WindowSetInfo_PB8 = Nothing
        ' Shared by every rule below; each rule assigns it afresh before its first test, so no
        ' rule inherits the previous rule's outcome.
        Dim bCondition As Boolean
        'Script 99

        For w As Integer = 0 To iWindowCount - 1
            ' Every Get and Set below targets this unit's container only, so "+" and "x" rules
            ' combine with values already stored for unit w, including values written by rules
            ' earlier in this loop pass.
            Dim oPriceMod As PriceModContainer = m_lUnitPriceMods(w)
            Dim oWindowInfo As WindowInfo_PB8 = lWinInfos(w)
            Dim oGaInfo As GrilleAppInfo_PB8 = lGaInfos(w)

            'finds windowset object
            For ws As Integer = 0 To iWindowsetCount - 1
                ' Linear scan that stops at the first match: a window listed in more than one
                ' windowset is paired with the lowest-indexed one.
                If lWsInfos(ws).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    o_Wind = lWsInfos(ws)
                    Exit For
                End If
            Next


            ' Rule 87354 is an OR of two AND chains. It is true for a visible "2 Point Flushbolt
            ' Prep Apply Guts" answer on an exterior door that is a loose sash. It is also true
            ' for a visible "Multi-Point Prep Apply Guts" answer that is French hinged, an
            ' inactive sash and a loose sash. Each following "If bCondition" adds one AND term;
            ' the "If Not bCondition" block starts the second alternative.
            bCondition = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "2 Point Flushbolt Prep Apply Guts") AndAlso (IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware))
            If bCondition Then
                ' A set CFNotSet_ flag means the cached condition has not been computed yet.
                ' CustomCondition runs once, its answer goes into CF_, and clearing the flag makes
                ' every later rule read the stored value. Because this block sits inside "If
                ' bCondition", the custom condition is only evaluated when the earlier terms
                ' already hold.
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = oWindowInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseSash Then
                    oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseSash = False
                End If
                bCondition = oWindowInfo.CF_IsLooseSash
            End If
            ' Reached when any term of the first alternative failed, and bCondition is recomputed
            ' from the answer alone. For example, an exterior door answered "2 Point Flushbolt
            ' Prep Apply Guts" that is not a loose sash arrives here, then fails the second answer
            ' comparison, because one answer cannot equal both strings, so the rule ends false.
            If Not bCondition Then
                bCondition = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep Apply Guts") AndAlso (IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsFrenchHinged Then
                        oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCondition = oWindowInfo.CF_IsFrenchHinged
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsInactiveSash Then
                        oWindowInfo.CF_IsInactiveSash = CustomCondition("IsInactiveSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsInactiveSash = False
                    End If
                    bCondition = oWindowInfo.CF_IsInactiveSash
                End If
                If bCondition Then
                    ' If the first alternative got as far as its loose-sash test, IsLooseSash is
                    ' already cached, and this block only reads it.
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bCondition = oWindowInfo.CF_IsLooseSash
                End If
            End If
            If bCondition Then
                ' The table lookup is keyed by the unit's pricing-lookup answer within the named
                ' reference field. The result replaces "Hardware" outright, as the "=" operator in
                ' the history entry records.
                Dim strLookup As String = oWindowInfo.QV16_Unit_PricingLookupAnswer
                Dim strWhere As String = String.Empty
                Dim strReffield As String = "Hardware - Swing Dr Sash Mpt Guts-2pt FB Guts 2017"
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = DataAccess.LookupPricingAttr(strReffield, "0", strLookup, strWhere, m_iPriceBookID)
                ' savedPrice keeps the raw figure from the lookup or CustomValue. In "=" rules it
                ' equals the written value; in "+" and "x" rules it differs from the combined
                ' result. AddPricingHistory receives both.
                savedPrice = returnPrice
                oPriceMod.SetPriceModValue("Hardware", returnPrice)
                ' Each history entry passes the price-mod name, the resulting value, the unit
                ' index w, the operator and a fixed rule number. -1 goes to the remaining index
                ' arguments and to the SubUnitTypes argument.
                AddPricingHistory("Hardware", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "=", 87354, savedPrice, False)
            End If


            ' Rule 87355 requires a visible "Von Duprin Hardware" answer on a unit that is a
            ' complete unit, a Teutonic entrance door and vinyl. Its answer string differs from
            ' both strings tested in rule 87354, so at most one of the two rules writes "Hardware"
            ' for a unit. The lookup key here is the hardware answer itself, not the
            ' pricing-lookup answer.
            bCondition = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Von Duprin Hardware") AndAlso (IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware))
            If bCondition Then
                If oWindowInfo.CFNotSet_IsCompleteUnit Then
                    oWindowInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsCompleteUnit = False
                End If
                bCondition = oWindowInfo.CF_IsCompleteUnit
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                    oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                End If
                bCondition = oWindowInfo.CF_IsTeutonicEntranceDoor
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = oWindowInfo.CF_IsVinyl
            End If
            If bCondition Then
                Dim strLookup As String = oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                Dim strWhere As String = String.Empty
                Dim strReffield As String = "Hardware - Vinyl Teutonic Entrance Door 2014"
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = DataAccess.LookupPricingAttr(strReffield, "0", strLookup, strWhere, m_iPriceBookID)
                savedPrice = returnPrice
                oPriceMod.SetPriceModValue("Hardware", returnPrice)
                AddPricingHistory("Hardware", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "=", 87355, savedPrice, False)
            End If


            ' Rule 87356 accepts either a heavy-duty or a light-duty closer answer, and both
            ' alternatives also require vinyl and a Teutonic entrance door. The lookup is keyed by
            ' the closer answer, so a single reference field prices both grades, and "Closer" is
            ' replaced.
            bCondition = (oWindowInfo.QV150_HardwareAccessories_CloserAnswer = "Heavy Duty Closer") AndAlso (IsVisible(oWindowInfo.Q150_HardwareAccessories_Closer))
            If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = oWindowInfo.CF_IsVinyl
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                    oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                End If
                bCondition = oWindowInfo.CF_IsTeutonicEntranceDoor
            End If
            If Not bCondition Then
                bCondition = (oWindowInfo.QV150_HardwareAccessories_CloserAnswer = "Light Duty Closer") AndAlso (IsVisible(oWindowInfo.Q150_HardwareAccessories_Closer))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    bCondition = oWindowInfo.CF_IsTeutonicEntranceDoor
                End If
            End If
            If bCondition Then
                Dim strLookup As String = oWindowInfo.QV150_HardwareAccessories_CloserAnswer
                Dim strWhere As String = String.Empty
                Dim strReffield As String = "Hardware - Vinyl Teutonic Entrance Closer 2014"
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = DataAccess.LookupPricingAttr(strReffield, "0", strLookup, strWhere, m_iPriceBookID)
                savedPrice = returnPrice
                oPriceMod.SetPriceModValue("Closer", returnPrice)
                AddPricingHistory("Closer", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "=", 87356, savedPrice, False)
            End If


            ' Rule 87357 applies only to vinyl units answering "Keyed Alike Within Product Line".
            ' It adds the looked-up amount to the current "Keyed Alike" value. For example, a
            ' stored 10 plus a lookup of 25 gives 35, and the history receives 35 and 25.
            bCondition = (oWindowInfo.QV151_HardwareAccessories_KeyedAlikeAnswer = "Keyed Alike Within Product Line") AndAlso (IsVisible(oWindowInfo.Q151_HardwareAccessories_KeyedAlike))
            If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = oWindowInfo.CF_IsVinyl
            End If
            If bCondition Then
                Dim strLookup As String = oWindowInfo.QV151_HardwareAccessories_KeyedAlikeAnswer
                Dim strWhere As String = String.Empty
                Dim strReffield As String = "Hardware - Vinyl Swing-Sliding Door Key Alike 2014"
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = DataAccess.LookupPricingAttr(strReffield, "0", strLookup, strWhere, m_iPriceBookID)
                savedPrice = returnPrice
                returnPrice = returnPrice + oPriceMod.GetPriceModValue("Keyed Alike")
                oPriceMod.SetPriceModValue("Keyed Alike", returnPrice)
                AddPricingHistory("Keyed Alike", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "+", 87357, savedPrice, False)
            End If


            ' Rule 87358 has three alternatives, one per keyed-alike answer, and each requires the
            ' unit not to be vinyl. For a vinyl unit answering "Within Product Line", the first
            ' alternative becomes false and the other two fail on the answer text. So rules 87357
            ' and 87358 never both add for the same unit.
            bCondition = (oWindowInfo.QV151_HardwareAccessories_KeyedAlikeAnswer = "Keyed Alike Within Product Line") AndAlso (IsVisible(oWindowInfo.Q151_HardwareAccessories_KeyedAlike))
            If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                ' The Not inverts the cached IsVinyl answer; the cache itself stores the unnegated
                ' result.
                bCondition = Not oWindowInfo.CF_IsVinyl
            End If
            If Not bCondition Then
                bCondition = (oWindowInfo.QV151_HardwareAccessories_KeyedAlikeAnswer = "Keyed Alike Across Product Lines") AndAlso (IsVisible(oWindowInfo.Q151_HardwareAccessories_KeyedAlike))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsVinyl
                End If
            End If
            If Not bCondition Then
                bCondition = (oWindowInfo.QV151_HardwareAccessories_KeyedAlikeAnswer = "Keyed to Customer Key") AndAlso (IsVisible(oWindowInfo.Q151_HardwareAccessories_KeyedAlike))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsVinyl
                End If
            End If
            If bCondition Then
                Dim strLookup As String = oWindowInfo.QV151_HardwareAccessories_KeyedAlikeAnswer
                Dim strWhere As String = String.Empty
                Dim strReffield As String = "Hardware - Swing-Sliding Door Keyed Alike 2017"
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = DataAccess.LookupPricingAttr(strReffield, "0", strLookup, strWhere, m_iPriceBookID)
                savedPrice = returnPrice
                ' Same accumulation as rule 87357, using a different reference field; the lookup
                ' is keyed by whichever of the three answers matched.
                returnPrice = returnPrice + oPriceMod.GetPriceModValue("Keyed Alike")
                oPriceMod.SetPriceModValue("Keyed Alike", returnPrice)
                AddPricingHistory("Keyed Alike", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "+", 87358, savedPrice, False)
            End If


            ' Rule 87359 reads the separate component-parts question Q152 and requires
            ' IsStandAloneComponentPartsDoorHandleSets in each of its three answer alternatives.
            ' Its "=" write replaces any amount that rules 87357 or 87358 added to "Keyed Alike"
            ' above.
            bCondition = (oWindowInfo.QV152_ComponentParts_KeyedAlikeAnswer = "Keyed Alike Within Product Line") AndAlso (IsVisible(oWindowInfo.Q152_ComponentParts_KeyedAlike))
            If bCondition Then
                If oWindowInfo.CFNotSet_IsStandAloneComponentPartsDoorHandleSets Then
                    oWindowInfo.CF_IsStandAloneComponentPartsDoorHandleSets = CustomCondition("IsStandAloneComponentPartsDoorHandleSets", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsStandAloneComponentPartsDoorHandleSets = False
                End If
                bCondition = oWindowInfo.CF_IsStandAloneComponentPartsDoorHandleSets
            End If
            If Not bCondition Then
                bCondition = (oWindowInfo.QV152_ComponentParts_KeyedAlikeAnswer = "Keyed Alike Across Product Lines") AndAlso (IsVisible(oWindowInfo.Q152_ComponentParts_KeyedAlike))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsStandAloneComponentPartsDoorHandleSets Then
                        oWindowInfo.CF_IsStandAloneComponentPartsDoorHandleSets = CustomCondition("IsStandAloneComponentPartsDoorHandleSets", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandAloneComponentPartsDoorHandleSets = False
                    End If
                    bCondition = oWindowInfo.CF_IsStandAloneComponentPartsDoorHandleSets
                End If
            End If
            If Not bCondition Then
                bCondition = (oWindowInfo.QV152_ComponentParts_KeyedAlikeAnswer = "Keyed to Customer Key") AndAlso (IsVisible(oWindowInfo.Q152_ComponentParts_KeyedAlike))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsStandAloneComponentPartsDoorHandleSets Then
                        oWindowInfo.CF_IsStandAloneComponentPartsDoorHandleSets = CustomCondition("IsStandAloneComponentPartsDoorHandleSets", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandAloneComponentPartsDoorHandleSets = False
                    End If
                    bCondition = oWindowInfo.CF_IsStandAloneComponentPartsDoorHandleSets
                End If
            End If
            If bCondition Then
                Dim returnPrice As Single
                Dim savedPrice As Single

                ' The price comes directly from the named custom value, not from a pricing table.
                returnPrice = CustomValue("ReturnDoorHandleSetKeyAlikePrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                savedPrice = returnPrice
                oPriceMod.SetPriceModValue("Keyed Alike", returnPrice)
                AddPricingHistory("Keyed Alike", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "=", 87359, savedPrice, False)
            End If


            ' Rule 87360 tests no question, only cached conditions, so IsExteriorDoor is computed
            ' here for every unit whose cache is still unset.
            If oWindowInfo.CFNotSet_IsExteriorDoor Then
                oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsExteriorDoor = False
            End If
            bCondition = oWindowInfo.CF_IsExteriorDoor
            If bCondition Then
                If oWindowInfo.CFNotSet_IsFrenchHinged Then
                    oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFrenchHinged = False
                End If
                bCondition = Not oWindowInfo.CF_IsFrenchHinged
            End If
            If bCondition Then
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                savedPrice = returnPrice
                ' Scales "Keyed Alike" by the custom venting count for exterior doors that are not
                ' French hinged. For example, a stored 35 with a count of 2 becomes 70, and the
                ' history receives 70 with savedPrice 2 and operator "x". The rule scales whatever
                ' the rules above left in "Keyed Alike".
                returnPrice = returnPrice * oPriceMod.GetPriceModValue("Keyed Alike")
                oPriceMod.SetPriceModValue("Keyed Alike", returnPrice)
                AddPricingHistory("Keyed Alike", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "x", 87360, savedPrice, False)
            End If


            ' Rule 87361 requires a visible "Multi-Point Lock" answer, a visible "No" for the
            ' half-cylinder question, an exterior door and French hinging. Rule 87360 requires the
            ' opposite hinging, so at most one of the two rescales "Keyed Alike" for a unit.
            bCondition = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock") AndAlso (IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware))
            bCondition = bCondition AndAlso (oWindowInfo.QV153_HardwareAccessories_HalfCylinderonInactivePanelAnswer = "No") AndAlso (IsVisible(oWindowInfo.Q153_HardwareAccessories_HalfCylinderonInactivePanel))
            If bCondition Then
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = oWindowInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsFrenchHinged Then
                    oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFrenchHinged = False
                End If
                bCondition = oWindowInfo.CF_IsFrenchHinged
            End If
            If bCondition Then
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = oPriceMod.GetPriceModValue("Keyed Alike")
                returnPrice = returnPrice * 2
                ' savedPrice is captured after doubling, so the history gets the same figure twice
                ' with operator "=". For example, 35 becomes 70, and both values logged are 70.
                savedPrice = returnPrice
                oPriceMod.SetPriceModValue("Keyed Alike", returnPrice)
                AddPricingHistory("Keyed Alike", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "=", 87361, savedPrice, False)
            End If


            ' Rule 87362 covers panel heights of 96 or less; rule 87365 handles heights above 96.
            ' A height of exactly 96 qualifies here. Its first alternative requires a visible
            ' "Multi-Point Lock" answer, not vinyl, not the remod pricing exception, a folding
            ' unit and a custom-height unit.
            bCondition = oWindowInfo.DV154_IndividualPanelHeightValue <= 96
            bCondition = bCondition AndAlso (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock") AndAlso (IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware))
            If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oWindowInfo.CF_IsVinyl
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                    oWindowInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                End If
                bCondition = Not oWindowInfo.CF_IsRemodbyCustomSizeForPricingException
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsFoldingDoorOrWindow Then
                    oWindowInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bCondition = oWindowInfo.CF_IsFoldingDoorOrWindow
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsCustomHeightUnit Then
                    oWindowInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsCustomHeightUnit = False
                End If
                bCondition = oWindowInfo.CF_IsCustomHeightUnit
            End If
            ' The second alternative repeats the height and lock tests. It then requires not
            ' VistaLuxeAL, not vinyl, a pivot door and a custom-height unit.
            If Not bCondition Then
                bCondition = oWindowInfo.DV154_IndividualPanelHeightValue <= 96
                bCondition = bCondition AndAlso (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock") AndAlso (IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVistaLuxeAL Then
                        oWindowInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsVistaLuxeAL
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsPivotDoor Then
                        oWindowInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsPivotDoor = False
                    End If
                    bCondition = oWindowInfo.CF_IsPivotDoor
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsCustomHeightUnit Then
                        oWindowInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bCondition = oWindowInfo.CF_IsCustomHeightUnit
                End If
            End If
            If bCondition Then
                Dim strLookup As String = oWindowInfo.QV16_Unit_PricingLookupAnswer
                Dim strWhere As String = String.Empty
                Dim strReffield As String = "Hardware - Multi-Pt Special Height 2017"
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = DataAccess.LookupPricingAttr(strReffield, "0", strLookup, strWhere, m_iPriceBookID)
                savedPrice = returnPrice
                ' Adds the table amount onto the current "Multi-Pt Special Height" value, so a
                ' value already stored for this unit is increased, not replaced.
                returnPrice = returnPrice + oPriceMod.GetPriceModValue("Multi-Pt Special Height")
                oPriceMod.SetPriceModValue("Multi-Pt Special Height", returnPrice)
                AddPricingHistory("Multi-Pt Special Height", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "+", 87362, savedPrice, False)
            End If


            ' Rule 87363 has no height or hardware test. It is true for a custom-height exterior
            ' door that is not folding, not under the remod exception and not vinyl. It is also
            ' true for a custom-height pivot door that is neither vinyl nor VistaLuxeAL.
            If oWindowInfo.CFNotSet_IsCustomHeightUnit Then
                oWindowInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsCustomHeightUnit = False
            End If
            bCondition = oWindowInfo.CF_IsCustomHeightUnit
            If bCondition Then
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCondition = oWindowInfo.CF_IsExteriorDoor
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsFoldingDoorOrWindow Then
                    oWindowInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bCondition = Not oWindowInfo.CF_IsFoldingDoorOrWindow
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                    oWindowInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                End If
                bCondition = Not oWindowInfo.CF_IsRemodbyCustomSizeForPricingException
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oWindowInfo.CF_IsVinyl
            End If
            If Not bCondition Then
                ' IsCustomHeightUnit was cached at the top of this rule, so this block only
                ' re-reads it.
                If oWindowInfo.CFNotSet_IsCustomHeightUnit Then
                    oWindowInfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsCustomHeightUnit = False
                End If
                bCondition = oWindowInfo.CF_IsCustomHeightUnit
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsPivotDoor Then
                        oWindowInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsPivotDoor = False
                    End If
                    bCondition = oWindowInfo.CF_IsPivotDoor
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsVistaLuxeAL Then
                        oWindowInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bCondition = Not oWindowInfo.CF_IsVistaLuxeAL
                End If
            End If
            If bCondition Then
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = CustomValue("ReturnMultiPointSpecialHeightPrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                savedPrice = returnPrice
                ' The "=" write replaces any amount that rule 87362 added to "Multi-Pt Special
                ' Height".
                oPriceMod.SetPriceModValue("Multi-Pt Special Height", returnPrice)
                AddPricingHistory("Multi-Pt Special Height", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "=", 87363, savedPrice, False)
            End If


            ' Rule 87364 scales "Multi-Pt Special Height" by the venting count for exterior doors
            ' that are not French hinged and not under the remod exception. It runs whether or not
            ' rules 87362 and 87363 wrote a value, multiplying whatever the container holds. For
            ' example, 120 with a count of 2 gives 240.
            If oWindowInfo.CFNotSet_IsExteriorDoor Then
                oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsExteriorDoor = False
            End If
            bCondition = oWindowInfo.CF_IsExteriorDoor
            If bCondition Then
                If oWindowInfo.CFNotSet_IsFrenchHinged Then
                    oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFrenchHinged = False
                End If
                bCondition = Not oWindowInfo.CF_IsFrenchHinged
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                    oWindowInfo.CF_IsRemodbyCustomSizeForPricingException = CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                End If
                bCondition = Not oWindowInfo.CF_IsRemodbyCustomSizeForPricingException
            End If
            If bCondition Then
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                savedPrice = returnPrice
                returnPrice = returnPrice * oPriceMod.GetPriceModValue("Multi-Pt Special Height")
                oPriceMod.SetPriceModValue("Multi-Pt Special Height", returnPrice)
                AddPricingHistory("Multi-Pt Special Height", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "x", 87364, savedPrice, False)
            End If


            ' Rule 87365 covers panel heights above 96; for example, 97 qualifies and 96 does not.
            ' It also requires a visible "Multi-Point Lock" answer, not vinyl and a folding unit,
            ' and it adds the table amount to "Multi-Point Extension".
            bCondition = oWindowInfo.DV154_IndividualPanelHeightValue > 96
            bCondition = bCondition AndAlso (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock") AndAlso (IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware))
            If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oWindowInfo.CF_IsVinyl
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsFoldingDoorOrWindow Then
                    oWindowInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bCondition = oWindowInfo.CF_IsFoldingDoorOrWindow
            End If
            If bCondition Then
                Dim strLookup As String = oWindowInfo.QV16_Unit_PricingLookupAnswer
                Dim strWhere As String = String.Empty
                Dim strReffield As String = "Hardware - Multi-Pt Extension Add over 8-0 Ht 2017"
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = DataAccess.LookupPricingAttr(strReffield, "0", strLookup, strWhere, m_iPriceBookID)
                savedPrice = returnPrice
                returnPrice = returnPrice + oPriceMod.GetPriceModValue("Multi-Point Extension")
                oPriceMod.SetPriceModValue("Multi-Point Extension", returnPrice)
                AddPricingHistory("Multi-Point Extension", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "+", 87365, savedPrice, False)
            End If


            ' Rule 87366 requires an exterior door that is neither folding nor vinyl. Rule 87365
            ' requires a folding unit, so the two never both write "Multi-Point Extension" for a
            ' unit.
            If oWindowInfo.CFNotSet_IsExteriorDoor Then
                oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsExteriorDoor = False
            End If
            bCondition = oWindowInfo.CF_IsExteriorDoor
            If bCondition Then
                If oWindowInfo.CFNotSet_IsFoldingDoorOrWindow Then
                    oWindowInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFoldingDoorOrWindow = False
                End If
                bCondition = Not oWindowInfo.CF_IsFoldingDoorOrWindow
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oWindowInfo.CF_IsVinyl
            End If
            If bCondition Then
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = CustomValue("ReturnMultiPointExtensionPrice", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                savedPrice = returnPrice
                oPriceMod.SetPriceModValue("Multi-Point Extension", returnPrice)
                AddPricingHistory("Multi-Point Extension", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "=", 87366, savedPrice, False)
            End If


            ' Rule 87367 has the same conditions as rule 87360, exterior and not French hinged. It
            ' multiplies "Multi-Point Extension" by the venting count. For example, 50 with a
            ' count of 3 gives 150, logged with savedPrice 3 and operator "x".
            If oWindowInfo.CFNotSet_IsExteriorDoor Then
                oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsExteriorDoor = False
            End If
            bCondition = oWindowInfo.CF_IsExteriorDoor
            If bCondition Then
                If oWindowInfo.CFNotSet_IsFrenchHinged Then
                    oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsFrenchHinged = False
                End If
                bCondition = Not oWindowInfo.CF_IsFrenchHinged
            End If
            If bCondition Then
                Dim returnPrice As Single
                Dim savedPrice As Single

                returnPrice = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                savedPrice = returnPrice
                returnPrice = returnPrice * oPriceMod.GetPriceModValue("Multi-Point Extension")
                oPriceMod.SetPriceModValue("Multi-Point Extension", returnPrice)
                AddPricingHistory("Multi-Point Extension", returnPrice, w, -1, CType(-1, SubUnitTypes), -1, "x", 87367, savedPrice, False)

            End If

        Next 'windows


    End Sub

#End Region

End Class
