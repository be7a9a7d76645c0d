' Adds a hardware surcharge to a window's price-mod container when the window has one of a fixed
' set of door-hardware answers and passes a fixed chain of custom pricing conditions. For each
' window index, the method takes the container at that index from m_lUnitPriceMods, the window
' info and the first windowset that holds the window. It then tests hardware scenarios in a fixed
' order, and the first one that passes stops the rest. Each custom condition is computed through
' CustomCondition at most once per window and cached on the window info through paired CF_ and
' CFNotSet_ members, so later scenarios reuse earlier results. A passing window gets a price from
' the pricing table keyed by its door-hardware answer, which is added to the "Hardware" price mod
' and recorded in the pricing history.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " PB7 - Shaping Dies "

#Region " Schedules "


#End Region ' Schedules

#Region " Mull Pricing "

#End Region ' Mull Pricing

#Region " Window Pricing "

#Region " Door Hardware"

    ''' <summary>
    ''' Visits windows 0 to iWindowCount - 1 and expects m_lUnitPriceMods, lWinInfos and lGaInfos to
    ''' hold an entry for each of those indexes, and lWsInfos to hold iWindowsetCount entries; a
    ''' shorter collection raises an out-of-range error. When iWindowCount is zero the loop body
    ''' never runs and no container changes. Each window is priced at most once per call. The
    ''' "Hardware" value is added to rather than replaced, so running the method twice over the same
    ''' containers adds the surcharge twice.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S108(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        'Local variables convenient to use when dealing with pricing objects
        Dim iIdx As Integer
        ' Container at the same index as the window. Its "Hardware" entry receives the surcharge,
        ' and it is also passed to every custom condition as context.
        Dim pmc As PriceModContainer                    'a convenient variable for current window's container of price mods 
        ' The cached custom-condition results are stored on this object, so they last as long as
        ' the window info object does.
        Dim oWindowInfo As WindowInfo_PB7               'a convenient variable for current window
        Dim oGrilleAppInfo As GrilleAppInfo_PB7         'a convenient variable for current window's grille app. info
        ' Used as the windowset index in the search below, despite its name.
        Dim lMullIdx As Integer
        ' Starts as Nothing and changes only when the windowset search finds a match.
        Dim oWsInfo As WindowSetInfo_PB7 = Nothing      'a convenient variable for the current mull's windowset info object

        'Pricing variables
        Dim dValue As Single                                        'price value
        ' Starts as the looked-up price and then becomes the container's running "Hardware" total,
        ' which is both stored and logged.
        Dim dInputValue As Single                                   'user value
        ' Lookup key for the pricing table. It is always the door-hardware answer, whichever
        ' scenario matched.
        Dim sAttribute As String
        ' Cleared to empty before every lookup, so nothing from a previous window is passed in
        ' with the key.
        Dim sAttrValue As String
        ' Also cleared before every lookup and passed to LookupPricingAttr together with the key.
        Dim sUnits As String
        ' Holds the result of the scenario under test. A True value stops every later scenario and
        ' triggers the pricing step for the current window.
        Dim bPriceMod As Boolean                                    'flag to determine if each scenario should be priced

        'Go through each window, extract the required info and store the values in local variables for efficient processing
        For iIdx = 0 To iWindowCount - 1

            'Pick up and store variables for current window
            pmc = m_lUnitPriceMods.Item(iIdx)
            ' lWinInfos and lGaInfos are indexed in step with m_lUnitPriceMods, so iIdx refers to
            ' the same window in all three.
            oWindowInfo = lWinInfos(iIdx)
            oGrilleAppInfo = lGaInfos(iIdx)

            'Get the current windows windowset info
            For lMullIdx = 0 To iWindowsetCount - 1
                ' Windowsets are checked in array order against the window's oWindow, so a window
                ' listed in more than one windowset is tied to the first one found.
                If lWsInfos(lMullIdx).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWsInfo = lWsInfos(lMullIdx)
                    ' Stopping at the first hit keeps a later windowset from overwriting the
                    ' match. If no windowset contains the window, oWsInfo keeps the value it
                    ' already had.
                    Exit For
                End If
            Next lMullIdx

            'Go through each applicable pricing scenario. Once the window matches a pricing scenario all other scenarios are skipped for the current window

            'Set the price mod value for the Window option
            bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Guts Only") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
            ' Scenario "Multi-Point Lock w/ Guts Only". It passes only if the answer matches, the
            ' question is visible, IsFourWide, IsLooseSash, IsSlidingDoor and IsSUAll are True,
            ' and IsVinyl is False. Because AndAlso short-circuits, IsVisible is called only when
            ' the stored answer equals this text.
            If bPriceMod Then
                ' A True CFNotSet_ flag means the condition has not yet been computed for this
                ' window. Only then is CustomCondition called.
                If oWindowInfo.CFNotSet_IsFourWide Then
                    ' The condition gets the window's container and the current price book ID. Its
                    ' Boolean result is stored on the window info for reuse.
                    oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    ' Clearing the flag after storing the result is what makes the cache work.
                    ' Without it, the same condition would be evaluated again in every later
                    ' scenario that reaches it.
                    oWindowInfo.CFNotSet_IsFourWide = False
                End If
                ' bPriceMod now carries the four-wide result, so a False here skips the
                ' loose-sash, sliding-door, SU-all and vinyl checks for this scenario.
                bPriceMod = oWindowInfo.CF_IsFourWide
            End If
            ' Each gate tests one condition only when every earlier one held. A window that fails
            ' early never triggers the later CustomCondition calls.
            If bPriceMod Then
                If oWindowInfo.CFNotSet_IsLooseSash Then
                    oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseSash = False
                End If
                ' A four-wide window that is not loose-sash stops here, so its IsSlidingDoor,
                ' IsSUAll and IsVinyl stay uncomputed unless another scenario reaches them.
                bPriceMod = oWindowInfo.CF_IsLooseSash
            End If
            If bPriceMod Then
                If oWindowInfo.CFNotSet_IsSlidingDoor Then
                    oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' After this point the window is known to be four-wide, loose-sash and
                ' sliding-door.
                bPriceMod = oWindowInfo.CF_IsSlidingDoor
            End If
            If bPriceMod Then
                If oWindowInfo.CFNotSet_IsSUAll Then
                    oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSUAll = False
                End If
                ' Passing here means all four positive conditions returned True. Only the vinyl
                ' test remains.
                bPriceMod = oWindowInfo.CF_IsSUAll
            End If
            If bPriceMod Then
                ' IsVinyl is evaluated last and is the only condition in the chain whose result is
                ' negated.
                If oWindowInfo.CFNotSet_IsVinyl Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                ' Example: a window with the matching answer and all four positive conditions
                ' True, but IsVinyl True, ends with bPriceMod False, so the next scenarios are
                ' tried.
                bPriceMod = Not oWindowInfo.CF_IsVinyl
            End If

            ' Runs only when no earlier scenario passed. Every scenario uses the same condition
            ' chain, and the results are cached. A window whose answer matched but which failed
            ' the chain therefore fails again at the same condition in any later scenario whose
            ' text it also matches.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                ' Scenario "Multi-Point Prep". It reaches the conditions only when the text
                ' matches, so a window that matched scenario 1 can never get here past this gate.
                If bPriceMod Then
                    ' If the window's answer matches here, no earlier door-hardware scenario
                    ' matched its text. Without a "Guts Only" hardware color, IsFourWide is
                    ' therefore computed for the first time in this block.
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    ' Same four-wide gate as before, now read from the cache or from the call just
                    ' made.
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    ' A False cached IsLooseSash ends the scenario without calling CustomCondition
                    ' again.
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    ' The SU-all result, like the others, comes from the first scenario that
                    ' needed it.
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    ' A vinyl window again fails here, exactly as it would in every other
                    ' scenario.
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' Tried after both multi-point scenarios fail. Its text "Single Point Lock w/ Guts
            ' Only" must match exactly, so a window with "C Handle Single Point Lock w/ Guts Only"
            ' does not match here.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Guts Only") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                ' Example: for a window answered "Single Point Lock w/ Guts Only", scenarios 1 and
                ' 2 fail on text. If this chain passes, bPriceMod becomes True and every scenario
                ' below is skipped.
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    ' A cached False from an earlier block is enough to end this scenario at once.
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' Unlike the other scenarios, this one tests the hardware-color question for "Guts
            ' Only" instead of the door-hardware question. A window can therefore match here with
            ' any door-hardware answer, and the lookup still uses the door-hardware answer as its
            ' key.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Guts Only") AndAlso IsVisible(oWindowInfo.Q107_HardwareAccessories_HardwareColor)
                ' A window that gets this far with an unmatched door-hardware answer is the only
                ' way the conditions are computed without a door-hardware text match. Later
                ' scenarios for that window then find them cached.
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        ' Computed here for a window whose door-hardware answer matched none of
                        ' the first three scenarios but whose hardware color is "Guts Only".
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    ' Passing here prices the window even if its door-hardware answer appears in
                    ' no scenario text.
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' Tried next when neither the door-hardware scenarios above nor the hardware-color
            ' scenario passed. It is keyed on "C Handle Single Point Lock w/ Guts Only".
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "C Handle Single Point Lock w/ Guts Only") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                ' Conditions here may already be cached from the hardware-color scenario when that
                ' question's answer is "Guts Only".
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    ' Example: with a hardware color of "Guts Only" and a cached IsFourWide of
                    ' False, this block ends without any CustomCondition call.
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' Keyed on "#404 Multi-Point Lock w/ Guts Only". The full text must be equal, so it
            ' never overlaps the plain "Multi-Point Lock w/ Guts Only" scenario, which has its own
            ' pricing key.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Lock w/ Guts Only") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                ' Conditions for a "#404" window are evaluated here unless the hardware-color
                ' scenario already ran them.
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' "#404 Multi-Point Prep" scenario. It is distinct from "Multi-Point Prep" because the
            ' match is on the whole answer.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Prep") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    ' The cached four-wide flag is read exactly as in the earlier scenarios, so
                    ' the result for a given window cannot differ between scenarios.
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' "Pre-#404 Multi-Point Lock w/ Guts Only" scenario. Its prefix makes it a separate
            ' answer from both the plain and the "#404" lock scenarios.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Pre-#404 Multi-Point Lock w/ Guts Only") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    ' Reaching this gate means the window's answer is the pre-#404 lock text or
                    ' the window came here with a "Guts Only" hardware color.
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' "Pre-#404 Multi-Point Prep" scenario, which follows the same chain with its own
            ' answer text.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Pre-#404 Multi-Point Prep") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    ' A non-vinyl window that passes here is priced under the "Pre-#404
                    ' Multi-Point Prep" attribute row.
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' "Single Point Prep" scenario. It is separate from the "Single Point Lock w/ Guts
            ' Only" scenario above and from the single point preps with other prefixes below.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    ' For a "Single Point Prep" window, this is typically where IsFourWide is
                    ' first computed, because the earlier texts did not match.
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' "Madison Dual Point Prep" scenario. It has the same chain as the others and its own
            ' answer text.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Prep") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    ' Example: a Madison window that is four-wide, loose-sash, sliding-door and
                    ' SU-all, and not vinyl, leaves this block with bPriceMod True. The Dallas,
                    ' Allure, Square and Flush Pull scenarios are then skipped.
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' "Dallas Multi-Point Prep" scenario, tried only after all the earlier scenarios fail.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Prep") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' "Allure Single Point Prep" scenario. Its full text keeps it apart from the plain
            ' "Single Point Prep" scenario.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Prep") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' "Square Single Point Prep" scenario. It follows the same pattern as the other
            ' prefixed single point preps.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Prep") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' Last scenario, "Dual Point Flush Pull Prep". If it fails too, bPriceMod stays False
            ' and the window gets no hardware surcharge in this call.
            If (Not bPriceMod) Then
                'Set the price mod value for the Window option
                bPriceMod = (oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Prep") AndAlso IsVisible(oWindowInfo.Q112_HardwareAccessories_DoorHardware)
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsFourWide Then
                        oWindowInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFourWide = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsFourWide
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsLooseSash
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSlidingDoor Then
                        oWindowInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSlidingDoor
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsSUAll Then
                        oWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSUAll = False
                    End If
                    bPriceMod = oWindowInfo.CF_IsSUAll
                End If
                If bPriceMod Then
                    If oWindowInfo.CFNotSet_IsVinyl Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    ' After this line, bPriceMod is True only if the scenario that ran last passed
                    ' every gate. Earlier scenarios either failed or were skipped.
                    bPriceMod = Not oWindowInfo.CF_IsVinyl
                End If
            End If

            ' Pricing runs once per window at most, because only one scenario can leave bPriceMod
            ' True.
            If (bPriceMod) Then
                'Do the pricing
                'Get the values by looking up the attribute in the pricing table
                sAttribute = oWindowInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                sAttrValue = String.Empty
                sUnits = String.Empty
                ' DirectCast needs this instance to be a VSAPKLibrary at run time, or it throws
                ' InvalidCastException. The lookup passes the fixed identifier "1768", the key,
                ' the two cleared strings and the price book ID, and returns the price as a
                ' Single.
                dValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sUnits, "1768", sAttribute, sAttrValue, m_iPriceBookID)
                'Record the actual price = default value in the price list
                dInputValue = dValue
                'Calculate the actual price and store the temporary value in the price mod object - value will be converted after all price mods 
                'for the current unit have been processed
                '***** NOTE: For price mods, use the appropriate root price mod name based on what pricemod object is being worked on (e.g. BasePriceMods, ExtensionPriceMod, 
                ', NonPricedOptionPriceMods etc. The order in which the shape and shapeapp price scenarios are processed defines the order of processing for 
                'dependent price mods
                dInputValue += pmc.GetPriceModValue("Hardware")
                ' Writes back the existing "Hardware" value plus the looked-up price. Example: an
                ' existing 15 and a looked-up 40 store 55. The history entry that follows records
                ' 55 as the running total, 40 as the increment with "+", and iIdx to tie it to the
                ' window.
                pmc.SetPriceModValue("Hardware", dInputValue)
                'Record the pricing history to the price mod container
                AddPricingHistory("Hardware", dInputValue, iIdx, -1, SubUnitTypes.Custom, -1, "+", 86138, dValue, False)
            End If 'if pricing required

        Next iIdx

    End Sub

#End Region ' Door Hardware

#End Region ' Window Pricing

#Region " WindowSet Pricing "
#End Region ' WindowSet Pricing

#End Region ' PB7 - Shaping Dies

End Class
