' Adds swing-door hardware prep charges to each window's "Hardware" price-mod value, as one
' partial piece of the pricing class. For every window index it pairs the window's info record
' with the price-mod container at the same index in m_lUnitPriceMods. It then tests three charges
' in turn: a single-point charge, a multi-point charge, and a doubled multi-point charge for
' French-hinged units. Each charge is allowed when any one of several rule groups passes. A group
' combines the door-hardware answer with custom conditions that are computed at most once per
' window and cached in the window record. A passing charge is looked up by price book, summed into
' the container, and written to the pricing history.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    ''' <summary>
    ''' Runs the three hardware charge checks for windows 0 through iWindowCount - 1. It indexes
    ''' lWinInfos, lGaInfos and m_lUnitPriceMods with the same window index, and lWsInfos with
    ''' indexes below iWindowsetCount, so each must hold at least that many entries or the indexing
    ''' throws. The charges are cumulative: each one adds to whatever "Hardware" value the container
    ''' already holds, including amounts set before this call. Running the method twice on the same
    ''' containers would therefore add the charges twice.
    ''' </summary>
    <WeltaRia.JitInPKCachingAttribute()> _
   Private Sub GeneratePriceMods_PB7_S96(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)
        ' Single-precision running total: first the looked-up charge, then that charge plus the
        ' container's existing "Hardware" value.
        Dim dModValue As Single
        ' The charge alone, before it is added to the existing total; it is passed to
        ' AddPricingHistory next to the new total.
        Dim dUnmadeModValue As Single
        Dim iWindowIdx As Integer
        Dim iWindowsetIdx As Integer
        Dim ga As GeneratedScript_Pricing.GrilleAppInfo_PB7
        Dim sQV As String
        Dim sSubItem As String
        Dim sItemDet As String
        ' Result of the rule groups for the charge being tested. Each later group is evaluated
        ' only while this is still False, so it ends True when any group passed.
        Dim fUseIt As Boolean
        Dim oPriceModObj As NonCS_Pricing.PriceModContainer
        Dim win As GeneratedScript_Pricing.WindowInfo_PB7
        Dim ws As GeneratedScript_Pricing.WindowSetInfo_PB7 = Nothing
        ' Each pass handles one window. The index is also the position of that window's price-mod
        ' container and of its entry in the parallel info arrays. With iWindowCount of 0 the loop
        ' body never runs and nothing is priced.
        For iWindowIdx = 0 To iWindowCount - 1
            ' CType to the generic list throws InvalidCastException if m_lUnitPriceMods holds
            ' another type. The container fetched here is both the target of the price mods and
            ' the context handed to every CustomCondition call for this window.
            oPriceModObj = CType(m_lUnitPriceMods, System.Collections.Generic.List(Of NonCS_Pricing.PriceModContainer))(iWindowIdx)
            ' win is the record whose CF_ fields and CFNotSet_ flags are filled in as conditions
            ' are evaluated below.
            win = lWinInfos(iWindowIdx)
            ga = lGaInfos(iWindowIdx)
            ' Linear search for the window set whose Windows list holds this window's oWindow.
            For iWindowsetIdx = 0 To iWindowsetCount - 1
                ' ArrayList.Contains compares with Equals. The empty Then branch skips
                ' non-matching sets, and Exit For keeps the first matching set, so a window listed
                ' in two sets resolves to the lower index.
                If Not CType(lWsInfos(iWindowsetIdx).windowSet.Windows, System.Collections.ArrayList).Contains(win.oWindow) Then
                Else
                    ws = lWsInfos(iWindowsetIdx)
                    Exit For
                End If
            Next iWindowsetIdx
            'Add Hardware SWING DOOR HARDWARE SINGLE POINT Price Mod
            fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
            ' Rule group 1 of 6 for the single-point charge. Every group starts from the
            ' door-hardware answer and the visibility of its question, then tests cached custom
            ' conditions one by one. As soon as one fails, fUseIt is False and the remaining If
            ' blocks of the group are skipped, so those conditions are not evaluated at that
            ' point. Here the group needs "Single Point Prep" and an exterior door, and none of
            ' loose astragal, loose frame, loose sill, remodel size or vinyl.
            If fUseIt Then
                ' Lazy cache: the CFNotSet_ flag is True until the condition has been computed.
                ' CustomCondition therefore runs once, and later groups and charges for the same
                ' window read CF_IsExteriorDoor instead. Clearing the flag after storing the value
                ' is what keeps the call from repeating.
                If win.CFNotSet_IsExteriorDoor Then
                    ' The condition is asked for by name, with this window's price-mod container
                    ' and the current price book. Its result depends on that context, not on which
                    ' group is testing it.
                    win.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsExteriorDoor = False
                End If
                ' Positive test: the group continues only when the window is an exterior door.
                fUseIt = win.CF_IsExteriorDoor
            End If
            If fUseIt Then
                If win.CFNotSet_IsLooseAstragal Then
                    win.CF_IsLooseAstragal = Me.CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsLooseAstragal = False
                End If
                ' Negated test: a loose astragal disqualifies this group.
                fUseIt = Not (win.CF_IsLooseAstragal)
            End If
            If fUseIt Then
                If win.CFNotSet_IsLooseFrame Then
                    win.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsLooseFrame = False
                End If
                fUseIt = Not (win.CF_IsLooseFrame)
            End If
            If fUseIt Then
                If win.CFNotSet_IsLooseSill Then
                    win.CF_IsLooseSill = Me.CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsLooseSill = False
                End If
                fUseIt = Not (win.CF_IsLooseSill)
            End If
            If fUseIt Then
                If win.CFNotSet_IsRemodSize Then
                    win.CF_IsRemodSize = Me.CustomCondition("IsRemodSize", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsRemodSize = False
                End If
                ' Remodel size is checked only in group 1; group 2 has the same shape without it.
                fUseIt = Not (win.CF_IsRemodSize)
            End If
            If fUseIt Then
                If win.CFNotSet_IsVinyl Then
                    win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsVinyl = False
                End If
                fUseIt = Not (win.CF_IsVinyl)
            End If
            ' Group 2 runs only if group 1 failed. It accepts "2 Point Flushbolt Prep" instead of
            ' single point, yet adds the same single-point charge when it passes. For example, a
            ' flushbolt-prepped exterior door that is not loose astragal, frame or sill and not
            ' vinyl qualifies here even if it is a remodel size.
            If Not fUseIt Then
                ' IsVisible is called only when the answer matches, because AndAlso
                ' short-circuits.
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "2 Point Flushbolt Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                If fUseIt Then
                    If win.CFNotSet_IsExteriorDoor Then
                        win.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsExteriorDoor = False
                    End If
                    fUseIt = win.CF_IsExteriorDoor
                End If
                If fUseIt Then
                    If win.CFNotSet_IsLooseAstragal Then
                        win.CF_IsLooseAstragal = Me.CustomCondition("IsLooseAstragal", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseAstragal = False
                    End If
                    fUseIt = Not (win.CF_IsLooseAstragal)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    fUseIt = Not (win.CF_IsLooseFrame)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsLooseSill Then
                        win.CF_IsLooseSill = Me.CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseSill = False
                    End If
                    fUseIt = Not (win.CF_IsLooseSill)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
            End If
            ' Group 3: single point on a complete unit that is a folding door or window and not
            ' vinyl. An IsVinyl value cached by an earlier group is reused here without another
            ' call.
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                If fUseIt Then
                    If win.CFNotSet_IsCompleteUnit Then
                        win.CF_IsCompleteUnit = Me.CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsCompleteUnit = False
                    End If
                    fUseIt = win.CF_IsCompleteUnit
                End If
                If fUseIt Then
                    If win.CFNotSet_IsFoldingDoorOrWindow Then
                        win.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    fUseIt = win.CF_IsFoldingDoorOrWindow
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
            End If
            ' Group 4: single point, folding door or window, loose sash and IsSUAll true, not
            ' vinyl.
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                If fUseIt Then
                    If win.CFNotSet_IsFoldingDoorOrWindow Then
                        win.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    fUseIt = win.CF_IsFoldingDoorOrWindow
                End If
                If fUseIt Then
                    If win.CFNotSet_IsLooseSash Then
                        win.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseSash = False
                    End If
                    fUseIt = win.CF_IsLooseSash
                End If
                If fUseIt Then
                    If win.CFNotSet_IsSUAll Then
                        win.CF_IsSUAll = Me.CustomCondition("IsSUAll", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsSUAll = False
                    End If
                    fUseIt = win.CF_IsSUAll
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
            End If
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                ' Group 5 goes on only when the with-astragal answer is neither "Yes" nor "No".
                ' Each test is chained with AndAlso, so a False from the hardware check is kept.
                ' It then needs a folding door or window, a loose sash, IsSUAll false and not
                ' vinyl. That is group 4 with IsSUAll negated.
                fUseIt = fUseIt AndAlso win.QV38_HardwareAccessories_WithAstragalAnswer <> "Yes"
                fUseIt = fUseIt AndAlso win.QV38_HardwareAccessories_WithAstragalAnswer <> "No"
                If fUseIt Then
                    If win.CFNotSet_IsFoldingDoorOrWindow Then
                        win.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    fUseIt = win.CF_IsFoldingDoorOrWindow
                End If
                If fUseIt Then
                    If win.CFNotSet_IsLooseSash Then
                        win.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseSash = False
                    End If
                    fUseIt = win.CF_IsLooseSash
                End If
                If fUseIt Then
                    If win.CFNotSet_IsSUAll Then
                        win.CF_IsSUAll = Me.CustomCondition("IsSUAll", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsSUAll = False
                    End If
                    fUseIt = Not (win.CF_IsSUAll)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
            End If
            ' Group 6: single point, neither loose frame nor loose sill, a pivot door, not vinyl
            ' and not VistaLuxeAL. It is the only single-point group that tests IsPivotDoor and
            ' IsVistaLuxeAL.
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                If fUseIt Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    fUseIt = Not (win.CF_IsLooseFrame)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsLooseSill Then
                        win.CF_IsLooseSill = Me.CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseSill = False
                    End If
                    fUseIt = Not (win.CF_IsLooseSill)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsPivotDoor Then
                        win.CF_IsPivotDoor = Me.CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsPivotDoor = False
                    End If
                    fUseIt = win.CF_IsPivotDoor
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVistaLuxeAL Then
                        win.CF_IsVistaLuxeAL = Me.CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVistaLuxeAL = False
                    End If
                    fUseIt = Not (win.CF_IsVistaLuxeAL)
                End If
            End If
            'If the UseIt condition is true add the price mod
            If fUseIt Then
                ' Pricing step, reached when any of the six groups passed. The charge is keyed by
                ' the unit's pricing lookup answer and the current price book.
                sQV = win.QV16_Unit_PricingLookupAnswer
                sSubItem = String.Empty
                sItemDet = "Hardware - Swing Door Single-Pt Prep 2017"
                ' The item text and sQV select the amount. The French-hinged charge below reuses
                ' the multi-point item text with this same call shape.
                dModValue = [DataAccess].LookupPricingAttr(sItemDet, "0", sQV, sSubItem, m_iPriceBookID)
                ' Kept before the addition so the history shows this charge alone.
                dUnmadeModValue = dModValue
                ' Accumulates into the existing total. Example: a lookup of 35 on a container
                ' already holding 20 under "Hardware" stores 55, and logs 55 with 35 as the unmade
                ' value.
                dModValue += oPriceModObj.GetPriceModValue("Hardware")
                oPriceModObj.SetPriceModValue("Hardware", dModValue)
                ' Logs the new running total, the window index and the raw charge. 86065 is the
                ' number this charge passes, distinct from the 86066 and 86067 used by the two
                ' multi-point charges.
                Me.AddPricingHistory("Hardware", dModValue, iWindowIdx, -1, -1, -1, "+", 86065, dUnmadeModValue, False)
            End If   'End - Add Hardware SWING DOOR HARDWARE SINGLE POINT Price Mod
            'Add Hardware SWING DOOR HARDWARE MULTI POINT Price Mod
            fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
            ' Multi-point charge, group 1 of 7: "Multi-Point Prep", complete unit, exterior door,
            ' not French-hinged, not remodel size, not vinyl. The answer cannot equal both
            ' strings, so a window reaching any condition here evaluated none in the single-point
            ' groups. Caching pays off across these seven groups and the French-hinged charge
            ' below.
            If fUseIt Then
                If win.CFNotSet_IsCompleteUnit Then
                    win.CF_IsCompleteUnit = Me.CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsCompleteUnit = False
                End If
                fUseIt = win.CF_IsCompleteUnit
            End If
            If fUseIt Then
                If win.CFNotSet_IsExteriorDoor Then
                    win.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsExteriorDoor = False
                End If
                fUseIt = win.CF_IsExteriorDoor
            End If
            ' Negated here but required in French-hinged group 1, so a window passing group 1 of
            ' this charge never passes group 1 of that one. The other groups here do not test
            ' IsFrenchHinged.
            If fUseIt Then
                If win.CFNotSet_IsFrenchHinged Then
                    win.CF_IsFrenchHinged = Me.CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsFrenchHinged = False
                End If
                fUseIt = Not (win.CF_IsFrenchHinged)
            End If
            If fUseIt Then
                If win.CFNotSet_IsRemodSize Then
                    win.CF_IsRemodSize = Me.CustomCondition("IsRemodSize", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsRemodSize = False
                End If
                fUseIt = Not (win.CF_IsRemodSize)
            End If
            If fUseIt Then
                If win.CFNotSet_IsVinyl Then
                    win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsVinyl = False
                End If
                fUseIt = Not (win.CF_IsVinyl)
            End If
            ' Group 2: multi-point exterior door with a loose sash that is not remodel size, not
            ' IsSUAll and not vinyl.
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                If fUseIt Then
                    If win.CFNotSet_IsExteriorDoor Then
                        win.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsExteriorDoor = False
                    End If
                    fUseIt = win.CF_IsExteriorDoor
                End If
                If fUseIt Then
                    If win.CFNotSet_IsLooseSash Then
                        win.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseSash = False
                    End If
                    fUseIt = win.CF_IsLooseSash
                End If
                If fUseIt Then
                    If win.CFNotSet_IsRemodSize Then
                        win.CF_IsRemodSize = Me.CustomCondition("IsRemodSize", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsRemodSize = False
                    End If
                    fUseIt = Not (win.CF_IsRemodSize)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsSUAll Then
                        win.CF_IsSUAll = Me.CustomCondition("IsSUAll", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsSUAll = False
                    End If
                    fUseIt = Not (win.CF_IsSUAll)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
            End If
            ' Group 3: multi-point complete unit that is a folding door or window and not vinyl,
            ' mirroring single-point group 3.
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                If fUseIt Then
                    If win.CFNotSet_IsCompleteUnit Then
                        win.CF_IsCompleteUnit = Me.CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsCompleteUnit = False
                    End If
                    fUseIt = win.CF_IsCompleteUnit
                End If
                If fUseIt Then
                    If win.CFNotSet_IsFoldingDoorOrWindow Then
                        win.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    fUseIt = win.CF_IsFoldingDoorOrWindow
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
            End If
            ' Group 4: multi-point folding door or window with loose sash, IsSUAll true, not
            ' vinyl.
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                If fUseIt Then
                    If win.CFNotSet_IsFoldingDoorOrWindow Then
                        win.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    fUseIt = win.CF_IsFoldingDoorOrWindow
                End If
                If fUseIt Then
                    If win.CFNotSet_IsLooseSash Then
                        win.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseSash = False
                    End If
                    fUseIt = win.CF_IsLooseSash
                End If
                If fUseIt Then
                    If win.CFNotSet_IsSUAll Then
                        win.CF_IsSUAll = Me.CustomCondition("IsSUAll", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsSUAll = False
                    End If
                    fUseIt = win.CF_IsSUAll
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
            End If
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                ' Group 5: with-astragal answer neither "Yes" nor "No", then folding, loose sash,
                ' IsSUAll false and not vinyl. It matches single-point group 5 apart from the
                ' hardware answer.
                fUseIt = fUseIt AndAlso win.QV38_HardwareAccessories_WithAstragalAnswer <> "Yes"
                fUseIt = fUseIt AndAlso win.QV38_HardwareAccessories_WithAstragalAnswer <> "No"
                If fUseIt Then
                    If win.CFNotSet_IsFoldingDoorOrWindow Then
                        win.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    fUseIt = win.CF_IsFoldingDoorOrWindow
                End If
                If fUseIt Then
                    If win.CFNotSet_IsLooseSash Then
                        win.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseSash = False
                    End If
                    fUseIt = win.CF_IsLooseSash
                End If
                If fUseIt Then
                    If win.CFNotSet_IsSUAll Then
                        win.CF_IsSUAll = Me.CustomCondition("IsSUAll", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsSUAll = False
                    End If
                    fUseIt = Not (win.CF_IsSUAll)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
            End If
            ' Group 6: multi-point loose sash on a pivot door, not vinyl and not VistaLuxeAL.
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                If fUseIt Then
                    If win.CFNotSet_IsLooseSash Then
                        win.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseSash = False
                    End If
                    fUseIt = win.CF_IsLooseSash
                End If
                If fUseIt Then
                    If win.CFNotSet_IsPivotDoor Then
                        win.CF_IsPivotDoor = Me.CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsPivotDoor = False
                    End If
                    fUseIt = win.CF_IsPivotDoor
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVistaLuxeAL Then
                        win.CF_IsVistaLuxeAL = Me.CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVistaLuxeAL = False
                    End If
                    fUseIt = Not (win.CF_IsVistaLuxeAL)
                End If
            End If
            ' Group 7: multi-point complete unit on a pivot door, not vinyl and not VistaLuxeAL.
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                If fUseIt Then
                    If win.CFNotSet_IsCompleteUnit Then
                        win.CF_IsCompleteUnit = Me.CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsCompleteUnit = False
                    End If
                    fUseIt = win.CF_IsCompleteUnit
                End If
                If fUseIt Then
                    If win.CFNotSet_IsCompleteUnit Then
                        win.CF_IsCompleteUnit = Me.CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsCompleteUnit = False
                    End If
                    fUseIt = win.CF_IsCompleteUnit
                End If
                If fUseIt Then
                    If win.CFNotSet_IsPivotDoor Then
                        win.CF_IsPivotDoor = Me.CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsPivotDoor = False
                    End If
                    fUseIt = win.CF_IsPivotDoor
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVistaLuxeAL Then
                        win.CF_IsVistaLuxeAL = Me.CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVistaLuxeAL = False
                    End If
                    fUseIt = Not (win.CF_IsVistaLuxeAL)
                End If
            End If
            'If the UseIt condition is true add the price mod
            If fUseIt Then
                ' Same pricing steps as the single-point charge, using the multi-point item text.
                sQV = win.QV16_Unit_PricingLookupAnswer
                sSubItem = String.Empty
                sItemDet = "Hardware - Swing Door Multi-Pt Prep Add 2017"
                dModValue = [DataAccess].LookupPricingAttr(sItemDet, "0", sQV, sSubItem, m_iPriceBookID)
                dUnmadeModValue = dModValue
                dModValue += oPriceModObj.GetPriceModValue("Hardware")
                oPriceModObj.SetPriceModValue("Hardware", dModValue)
                ' 86066 marks this charge's history entry.
                Me.AddPricingHistory("Hardware", dModValue, iWindowIdx, -1, -1, -1, "+", 86066, dUnmadeModValue, False)
            End If   'End - Add Hardware SWING DOOR HARDWARE MULTI POINT Price Mod
            'Add Hardware SWING DOOR HARDWARE MULTI POINT Price Mod for French Hinged
            fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
            ' French-hinged multi-point charge, group 1: multi-point, complete unit, exterior
            ' door, French-hinged, not remodel size, not vinyl. It runs even when the plain
            ' multi-point charge was just added. For example, plain group 3 ignores
            ' IsFrenchHinged, so both charges can land in the same container.
            If fUseIt Then
                If win.CFNotSet_IsCompleteUnit Then
                    win.CF_IsCompleteUnit = Me.CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsCompleteUnit = False
                End If
                fUseIt = win.CF_IsCompleteUnit
            End If
            If fUseIt Then
                If win.CFNotSet_IsExteriorDoor Then
                    win.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsExteriorDoor = False
                End If
                fUseIt = win.CF_IsExteriorDoor
            End If
            If fUseIt Then
                If win.CFNotSet_IsFrenchHinged Then
                    win.CF_IsFrenchHinged = Me.CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsFrenchHinged = False
                End If
                ' Positive here, the reverse of the multi-point group 1 test.
                fUseIt = win.CF_IsFrenchHinged
            End If
            If fUseIt Then
                If win.CFNotSet_IsRemodSize Then
                    win.CF_IsRemodSize = Me.CustomCondition("IsRemodSize", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsRemodSize = False
                End If
                fUseIt = Not (win.CF_IsRemodSize)
            End If
            If fUseIt Then
                If win.CFNotSet_IsVinyl Then
                    win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                    win.CFNotSet_IsVinyl = False
                End If
                fUseIt = Not (win.CF_IsVinyl)
            End If
            ' Group 2: multi-point exterior French-hinged door with loose sash and IsSUAll true,
            ' not vinyl.
            If Not fUseIt Then
                fUseIt = win.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(win.Q112_HardwareAccessories_DoorHardware)
                If fUseIt Then
                    If win.CFNotSet_IsExteriorDoor Then
                        win.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsExteriorDoor = False
                    End If
                    fUseIt = win.CF_IsExteriorDoor
                End If
                If fUseIt Then
                    If win.CFNotSet_IsFrenchHinged Then
                        win.CF_IsFrenchHinged = Me.CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsFrenchHinged = False
                    End If
                    fUseIt = win.CF_IsFrenchHinged
                End If
                If fUseIt Then
                    If win.CFNotSet_IsLooseSash Then
                        win.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsLooseSash = False
                    End If
                    fUseIt = win.CF_IsLooseSash
                End If
                If fUseIt Then
                    If win.CFNotSet_IsSUAll Then
                        win.CF_IsSUAll = Me.CustomCondition("IsSUAll", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsSUAll = False
                    End If
                    fUseIt = win.CF_IsSUAll
                End If
                If fUseIt Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = Me.CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModObj, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    fUseIt = Not (win.CF_IsVinyl)
                End If
            End If
            'If the UseIt condition is true add the price mod
            If fUseIt Then
                sQV = win.QV16_Unit_PricingLookupAnswer
                sSubItem = String.Empty
                sItemDet = "Hardware - Swing Door Multi-Pt Prep Add 2017"
                ' Looks up the same item text as the plain multi-point charge.
                dModValue = [DataAccess].LookupPricingAttr(sItemDet, "0", sQV, sSubItem, m_iPriceBookID)
                ' Doubles the charge before it is recorded. Example: a lookup of 40 becomes 80;
                ' with 25 already under "Hardware", the container ends at 105 and the history logs
                ' 105 with 80 as the unmade value.
                dModValue *= 2
                dUnmadeModValue = dModValue
                dModValue += oPriceModObj.GetPriceModValue("Hardware")
                oPriceModObj.SetPriceModValue("Hardware", dModValue)
                ' 86067 marks this charge's history entry; the -1 arguments and "+" are the same
                ' for all three charges.
                Me.AddPricingHistory("Hardware", dModValue, iWindowIdx, -1, -1, -1, "+", 86067, dUnmadeModValue, False)
            End If   'End - Add Hardware SWING DOOR HARDWARE MULTI POINT Price Mod for French Hinged
        Next iWindowIdx
    End Sub
End Class
