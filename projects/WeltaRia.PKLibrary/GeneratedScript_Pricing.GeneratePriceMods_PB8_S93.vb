' Adds a door-hardware surcharge to each priced unit whose hardware and handle answers, both
' visible, fit one of eleven eligibility clauses. For every unit, the method takes the unit's
' price mod container and unit info by index, searches for the unit's window set, then tries the
' clauses in order until one passes. Each clause starts with two string tests and goes on with
' CustomCondition tests, whose results are cached on the unit info through paired CFNotSet_ and
' CF_ members. A passing unit gets an amount looked up by rule name and hardware answer in price
' book m_iPriceBookID. That amount is added to the unit's "Hardware" price mod and logged with
' AddPricingHistory. The containers in m_lUnitPriceMods must exist for every index up to
' iWindowCount - 1 before the call, because each one is dereferenced.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Price Procedures Bank B_8"

    ''' <summary>
    ''' Returns nothing and reports its result only through side effects: the "Hardware" value in
    ''' each matching unit's container, one history entry per matching unit, and the CF_ caches
    ''' filled on the unit infos as conditions are evaluated. Units are handled one at a time in
    ''' index order, and no unit's outcome depends on another unit's answers. An exception thrown by
    ''' CustomCondition, the lookup or the history call is not caught here, so it ends the whole
    ''' loop and leaves the remaining units without the surcharge.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Overloads Sub GeneratePriceMods_PB8_S93(ByVal iWindowCount As Integer, _
                                                    ByVal iMullCount As Integer, _
                                                    ByVal iWindowsetCount As Integer, _
                                                    ByVal oWrap As WeltaRia.AVSAWrapping, _
                                                    ByVal wrapProps As WrapInfo_PB8, _
                                                    ByVal lWsInfos() As WindowSetInfo_PB8, _
                                                    ByVal lMullInfos() As MullInfo_PB8, _
                                                    ByVal lWinInfos() As WindowInfo_PB8, _
                                                    ByVal lGaInfos() As GrilleAppInfo_PB8, _
                                                    ByVal lGlassInfos()() As GlassInfo_PB8, _
                                                    ByVal lSlabInfos()() As SlabInfo_PB8, _
                                                    ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' Declared as Single despite its prefix, so the looked-up amount, the running total and
        ' the base copied from it below are all held in single precision.
        Dim dblUnitPriceModValue As Single
        Dim oGaInfo As GrilleAppInfo_PB8
        ' These three strings are assigned only after a clause has matched, just before the
        ' lookup, so they hold nothing meaningful while the clauses are being tested.
        Dim sQuestion As String, sSetAnswer As String, sRuleName As String
        ' Holds the verdict of the clause being tested; after a clause finishes, it is True only
        ' if every test in that clause passed, and that value decides whether the next clause runs
        ' at all.
        Dim bIsCondTrue As Boolean
        ' Points at the unit's own container, so the Hardware update further down changes the
        ' entry held in m_lUnitPriceMods for that unit.
        Dim oWindowPriceMods As NonCS_Pricing.PriceModContainer
        Dim oWinInfo As WindowInfo_PB8
        ' Set to Nothing only once, before the unit loop, and never reset per unit. When no set
        ' contains a unit's window, the variable keeps the set found for an earlier unit, or stays
        ' Nothing if none was ever found.
        Dim oWindowsetInfo As WindowSetInfo_PB8 = Nothing
        Dim i As Integer, j As Integer

        ' Units are addressed by the same index in m_lUnitPriceMods, lWinInfos and lGaInfos. Each
        ' array must hold at least iWindowCount entries in the same order, and with a count of
        ' zero nothing is priced.
        For i = 0 To iWindowCount - 1
            ' The same container is passed to every CustomCondition call for this unit and is also
            ' the target of the Hardware update. Because the update comes after all the tests, the
            ' conditions see the unit's price mods as they stood before this rule added to them.
            oWindowPriceMods = m_lUnitPriceMods(i)
            ' The answers, the question handles passed to IsVisible and the CF_ caches that every
            ' clause reads are all taken from this unit info.
            oWinInfo = lWinInfos(i)
            oGaInfo = lGaInfos(i)
            ' Scans window sets from index 0 and stops at the first whose Windows collection
            ' contains this unit's window, so a window listed in two sets is matched to the lower
            ' index. With an iWindowsetCount of zero, the scan does nothing.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWindowsetInfo = lWsInfos(j)
                    ' Exit For leaves only the inner j loop; the outer unit loop goes on with the
                    ' clause tests for the same unit.
                    Exit For
                End If
            Next

            ' This assignment always replaces the flag, so the previous unit's result never
            ' carries into this one. An answer only counts while its question is visible, so a
            ' value held by a hidden question never triggers the surcharge.
            If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" _
                AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                ' Both parts of the first test hold here. Because AndAlso short-circuits,
                ' IsVisible is called only after the answer text has matched, so units with other
                ' hardware never trigger that call.
                bIsCondTrue = True
            Else
                bIsCondTrue = False
            End If
            ' The handle test runs only when the hardware matched, and a failed handle test forces
            ' the flag back to False.
            If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" _
                AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                ' Reached only when the hardware already matched. For example, hardware "Single
                ' Point Lock" with the handle "No Handle - Guts Only - No Prep - Stat. Appearance"
                ' fails here, so clause 1 ends False and the later No Prep clauses get their turn.
                bIsCondTrue = True
            Else
                bIsCondTrue = False
            End If

            If bIsCondTrue Then
                ' Custom conditions are evaluated lazily and cached on the unit info. The first
                ' clause that reaches a test calls CustomCondition once and clears the CFNotSet
                ' flag, and every later clause for this unit reads the stored CF_ result. A unit
                ' whose answers fail the cheaper string tests never triggers the call, and its CF_
                ' value is neither computed nor read here.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    ' Each call builds a new parameter object from this unit's container and the
                    ' price book id. The name string is the only thing that differs between the
                    ' condition calls in this method.
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    ' Clearing the flag only after the result is stored is what lets later
                    ' clauses, and any other code checking this flag on the same unit info, skip
                    ' the call. If CustomCondition throws, the flag stays set and the exception
                    ' leaves this method.
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' The unit must be an exterior door for this clause to go on.
                bIsCondTrue = oWinInfo.CF_IsExteriorDoor
            End If
            If bIsCondTrue Then
                ' Loose frame is the second filter, so a unit that is a loose frame fails the
                ' clause even when it is an exterior door.
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Negated, so a cached True for IsLooseFrame turns the clause off, while a cached
                ' False lets it continue to the loose sill test.
                bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
            End If
            If bIsCondTrue Then
                ' Reached only by exterior doors that are not loose frames, so for other units the
                ' IsLooseSill cache can stay unfilled after this clause.
                If oWinInfo.CFNotSet_IsLooseSill Then
                    oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSill = False
                End If
                ' Like the loose frame test, this one is negated: a loose-sill unit ends the
                ' clause here.
                bIsCondTrue = Not oWinInfo.CF_IsLooseSill
            End If
            ' Vinyl units are excluded from every clause, including the folding and pivot ones.
            If bIsCondTrue Then
                ' IsVinyl is the last and most selective call in this clause. It runs only for
                ' units that passed both string tests and all three earlier conditions.
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' A True flag here means clause 1 matched, and every later block is skipped
                ' because each one starts with If Not bIsCondTrue.
                bIsCondTrue = Not oWinInfo.CF_IsVinyl
            End If

            ' Each later block runs only while no earlier clause has matched, so the clauses act
            ' as one OR and the first match wins. Because the amount depends only on the hardware
            ' answer, which clause matched never changes the price. It only decides which custom
            ' conditions get called for the unit.
            If Not bIsCondTrue Then
                ' Clause 2 uses the same handle and door filters as clause 1, but for the hardware
                ' answer "Single Point Lock w/ Dummy Set". A unit with that answer failed clause 1
                ' on its string test and made no condition call there.
                If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" _
                    AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bIsCondTrue = True
                Else
                    ' On entry to this block the flag is already False, so the Else only restates
                    ' it. The True branch is what allows the handle test below to run.
                    bIsCondTrue = False
                End If
                ' This handle test has the same shape as the one in clause 1: it runs only after a
                ' hardware match and forces False otherwise.
                If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" _
                    AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If

                ' A unit holds only one hardware answer, so one that reaches this test cannot have
                ' reached the exterior test in clause 1. The cached value therefore comes from
                ' this call or from earlier code that already cleared the flag.
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    ' Example: with "Single Point Lock w/ Dummy Set", the Guts Only handle and
                    ' IsExteriorDoor False, the clause ends here. No loose frame, loose sill or
                    ' vinyl call is made for that unit in this clause.
                    bIsCondTrue = oWinInfo.CF_IsExteriorDoor
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseSill
                End If
                ' The vinyl test closes clause 2 exactly as it closes clause 1, and a vinyl unit
                ' fails here whatever its hardware.
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' The hardware texts are spelled differently across clauses: "2 Point Flush Bolt" here
            ' and "2 Pt Flush Bolt & Dummy Set" below. Each must equal the stored answer exactly,
            ' or its clause never fires.
            If Not bIsCondTrue Then
                ' Clause 3 handles the hardware "Single Point Lock w/ 2 Point Flush Bolt" with the
                ' Guts Only handle. Example: such a unit with IsExteriorDoor True and loose frame,
                ' loose sill and vinyl all False ends this block with the flag True, so the rest
                ' of the clauses are skipped.
                If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" _
                    AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If
                If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" _
                    AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If

                ' From this point clause 3 runs the same four condition tests in the same order as
                ' clauses 1 and 2, reading the shared caches.
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    ' A non-exterior unit with this hardware fails every later clause as well. The
                    ' only clauses that skip the exterior test, 4, 9 and 11, require the plain
                    ' "Single Point Lock" answer.
                    bIsCondTrue = oWinInfo.CF_IsExteriorDoor
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseSill
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' This clause uses the same answers as the first one but requires a folding door or
            ' window instead of an exterior door, so a unit that failed the exterior test can
            ' still match here. Loose frame, loose sill and vinyl reuse whatever the earlier
            ' clauses cached.
            If Not bIsCondTrue Then
                ' Example: a plain Single Point Lock unit with the Guts Only handle whose
                ' IsExteriorDoor is False failed clause 1 at that test, before loose frame, loose
                ' sill and vinyl were reached. Here IsFoldingDoorOrWindow is called, and if it
                ' returns True, those three are computed now for the first time.
                If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" _
                    AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If
                If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" _
                    AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If

                If bIsCondTrue Then
                    ' IsFoldingDoorOrWindow appears only in clauses 4 and 9. Both require the
                    ' plain "Single Point Lock" answer, so its cache is filled only for units with
                    ' that hardware whose handle also matched.
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    ' Not negated, unlike the loose and vinyl tests: the unit must be a folding
                    ' door or window to continue.
                    bIsCondTrue = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' For a unit that already passed clause 1's loose frame test, this reads the
                    ' cached False without a call. Since clause 1 would then have matched unless
                    ' vinyl failed, this clause mainly serves units rejected there as
                    ' non-exterior.
                    bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseSill
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsVinyl
                End If
            End If

            If Not bIsCondTrue Then
                ' Clause 5 handles the hardware "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set"
                ' with the Guts Only handle, exterior door, not loose frame, not loose sill and
                ' not vinyl. It is the last Guts Only clause before the No Prep repeats.
                If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" _
                    AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If
                If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" _
                    AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If

                ' As in clauses 2 and 3, this hardware string cannot have matched an earlier
                ' clause, so this exterior test is the first one this unit reaches in the method.
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsCondTrue = oWinInfo.CF_IsExteriorDoor
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseSill
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' From here the clauses repeat the first five with the handle answer "No Handle - Guts
            ' Only - No Prep - Stat. Appearance" in place of "No Handle - Guts Only". Both handle
            ' answers lead to the same rule and the same amount.
            If Not bIsCondTrue Then
                ' Clause 6 mirrors clause 1 with the No Prep handle. A unit holds one handle
                ' answer, so at most one of clauses 1 and 6 can get past its handle test for any
                ' unit.
                If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" _
                    AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If
                If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" _
                    AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If

                ' For a plain Single Point Lock unit with the No Prep handle, this is the first
                ' place IsExteriorDoor can be called, because clauses 1 and 4 stopped at their
                ' handle test.
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsCondTrue = oWinInfo.CF_IsExteriorDoor
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseSill
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsVinyl
                End If
            End If

            If Not bIsCondTrue Then
                ' Clause 7 mirrors clause 2, "Single Point Lock w/ Dummy Set", with the No Prep
                ' handle.
                If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" _
                    AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If
                If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" _
                    AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If

                ' The door and material tests from here on are the same as in clause 2, so the
                ' cached results would be shared if both clauses were reached.
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsCondTrue = oWinInfo.CF_IsExteriorDoor
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseSill
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsVinyl
                End If
            End If

            If Not bIsCondTrue Then
                ' Clause 8 mirrors clause 3 with the No Prep handle. Example: hardware "Single
                ' Point Lock w/ 2 Point Flush Bolt" with the No Prep handle fails clauses 1 to 7
                ' on a string test, then passes here if the unit is exterior, not a loose frame,
                ' not a loose sill and not vinyl. The lookup key then becomes that hardware text.
                If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" _
                    AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If
                If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" _
                    AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If

                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsCondTrue = oWinInfo.CF_IsExteriorDoor
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseSill
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsVinyl
                End If
            End If

            If Not bIsCondTrue Then
                ' Clause 9 mirrors the folding clause 4 with the No Prep handle. A unit that
                ' failed clause 6 on IsExteriorDoor gets its folding test here.
                If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" _
                    AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If
                If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" _
                    AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If

                If bIsCondTrue Then
                    ' This is the second and last place IsFoldingDoorOrWindow can be called. If
                    ' clause 4 already filled the cache for this unit, no call is made here.
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bIsCondTrue = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseSill
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsVinyl
                End If
            End If

            If Not bIsCondTrue Then
                ' Clause 10 mirrors clause 5 with the No Prep handle and is the last clause that
                ' tests IsExteriorDoor.
                If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" _
                    AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If
                If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" _
                    AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If

                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsCondTrue = oWinInfo.CF_IsExteriorDoor
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseSill
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' The pivot clause needs the plain single point lock with the "Guts Only" handle and
            ' has no exterior-door test, but it also excludes VistaLuxeAL units. Here loose frame
            ' and loose sill are tested before the pivot test, so they may be called for units
            ' that then fail as non-pivot. The result does not depend on this order.
            If Not bIsCondTrue Then
                ' Clause 11, the pivot clause, accepts only the Guts Only handle and has no No
                ' Prep version. A plain Single Point Lock unit with the No Prep handle can
                ' therefore match only through clause 6 or clause 9.
                If oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" _
                    AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If
                If bIsCondTrue AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" _
                    AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType) Then
                    bIsCondTrue = True
                Else
                    bIsCondTrue = False
                End If

                ' Unlike every other clause, this one tests loose frame right after the string
                ' tests, without first requiring an exterior or folding unit.
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseFrame
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsLooseSill
                End If
                If bIsCondTrue Then
                    ' IsPivotDoor is called only here, and only for units whose loose frame and
                    ' loose sill tests both came back False.
                    If oWinInfo.CFNotSet_IsPivotDoor Then
                        oWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsPivotDoor = False
                    End If
                    ' Not negated: the unit must be a pivot door. A non-pivot unit ends the clause
                    ' here, and vinyl and VistaLuxeAL are not evaluated for it in this clause.
                    bIsCondTrue = oWinInfo.CF_IsPivotDoor
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not oWinInfo.CF_IsVinyl
                End If
                If bIsCondTrue Then
                    ' IsVistaLuxeAL is also called only here, as the last filter, so it runs only
                    ' for pivot units that are not vinyl.
                    If oWinInfo.CFNotSet_IsVistaLuxeAL Then
                        oWinInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oWindowPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    ' A cached True excludes the unit. Example: a non-vinyl pivot unit with the
                    ' plain Single Point Lock and the Guts Only handle that is also VistaLuxeAL
                    ' ends here with False and gets no surcharge.
                    bIsCondTrue = Not oWinInfo.CF_IsVistaLuxeAL
                End If
            End If

            ' True here means exactly one clause matched, since each later clause was skipped once
            ' the flag was True. A unit that matches none gets no lookup, no change to its
            ' Hardware value and no history entry.
            If bIsCondTrue Then
                ' sQuestion holds the hardware answer, which is what keys the lookup; sSetAnswer
                ' stays empty.
                sQuestion = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                ' The set answer passed to the lookup is always empty here. The lookup key is made
                ' up of the fixed rule name, the "0" argument, the hardware text held in sQuestion
                ' and the price book id.
                sSetAnswer = String.Empty
                ' The rule name is a lookup key into the price book data and must match it
                ' exactly.
                sRuleName = "Hardware - Swing Door Single-Pt Guts Only Add 2017"
                ' The surcharge is looked up by rule name and the matched hardware answer only.
                ' The handle answer and the door-type tests are not part of the key, so a "Guts
                ' Only" match and a "No Prep" match with the same hardware get the same amount.
                ' DirectCast throws InvalidCastException if this instance is not a VSAPKLibrary.
                dblUnitPriceModValue = DirectCast(Me, WeltaRia.VSAPKLibrary).DataAccess.LookupPricingAttr(sRuleName, "0", sQuestion, sSetAnswer, m_iPriceBookID)
                ' The lookup amount is kept apart so the history can show this rule's own share
                ' next to the running total, e.g. 40 as the base and 65.5 as the value.
                Dim dblUnitPriceModBase As Single = dblUnitPriceModValue
                ' The amount is added to whatever "Hardware" value is already in the container
                ' rather than written over it, so each run of this method adds it again. For
                ' example, a stored 25.5 and a looked-up 40 leave 65.5.
                dblUnitPriceModValue += oWindowPriceMods.GetPriceModValue("Hardware")
                ' The sum is written back under the same "Hardware" key it was read from. Any
                ' later rule that reads that key for this unit therefore sees this amount
                ' included.
                oWindowPriceMods.SetPriceModValue("Hardware", dblUnitPriceModValue)
                ' The history entry gets the unit index i, the new running total and, separately,
                ' the base amount from this rule.
                AddPricingHistory("Hardware", dblUnitPriceModValue, i, -1.0!, -1, -1.0!, "+", 87335, dblUnitPriceModBase, False)
            End If
        Next

    End Sub

#End Region
End Class
