' Builds the door-hardware price modifiers for every window of a PB7 order, one window at a time,
' writing them into that window's price-mod container and logging each change with
' AddPricingHistory. For each window it first finds the window set that contains it, then applies
' eight pricing rules in a fixed order. Each rule builds one Boolean from the answers to visible
' questions and from custom conditions, and when that Boolean is True it looks up a table price or
' a venting count. It then adds to, multiplies or assigns the "Hardware" or "Guts Only" modifier.
' Order matters because later rules multiply, add to or overwrite values that earlier rules wrote
' for the same window. Each custom condition is computed at most once per window through paired
' CFNotSet_/CF_ fields on the window info, and every later rule reuses the cached answer.
Imports System.Math
Imports ZALDETIA.DataServices
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Generated Script"
#Region "Price Book: PB7"

    ''' <summary>
    ''' The method returns nothing, so every result ends up in the containers held by
    ''' m_lUnitPriceMods and in the pricing history. Within one window the eight rules run top to
    ''' bottom. A rule may depend on what an earlier rule stored for the same window. The modifiers
    ''' of one window are never read while another window is priced.
    ''' </summary>
    <WeltaRia.JitInPKCaching()>
    Private Sub GeneratePriceMods_PB7_S97(ByVal iWindowCount As Integer, _
                                            ByVal iMullCount As Integer, _
                                            ByVal iWindowsetCount As Integer, _
                                            ByVal oWrap As WeltaRia.AVSAWrapping, _
                                            ByVal wrapProps As WrapInfo_PB7, _
                                            ByVal lWsInfos As WindowSetInfo_PB7(), _
                                            ByVal lMullInfos As MullInfo_PB7(), _
                                            ByVal lWinInfos As WindowInfo_PB7(), _
                                            ByVal lGaInfos As GrilleAppInfo_PB7(), _
                                            ByVal lGlassInfos As GlassInfo_PB7()(), _
                                            ByVal lSlabInfos As SlabInfo_PB7()(), _
                                            ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())


        '
        '  Price Mods for the Window Array
        '
        Dim wsinfo As WindowSetInfo_PB7 = Nothing
        ' wsinfo is declared outside the loop, so it is not reset for each window. If no window
        ' set contains the current window, the search below leaves it holding the previous
        ' window's set, or Nothing for the first window. The loop indexes m_lUnitPriceMods,
        ' lWinInfos and lGaInfos in parallel, so each needs at least iWindowCount entries. A count
        ' of zero or less skips the body entirely.
        For iCurrentWindowIndex As Integer = 0 To iWindowCount - 1
            ' Every GetPriceModValue and SetPriceModValue below goes through pmWindow. It is also
            ' passed into each CustomCondition and CustomValue call, so those calls see the same
            ' unit whose modifiers are being built.
            Dim pmWindow As NonCS_Pricing.PriceModContainer = Me.m_lUnitPriceMods(iCurrentWindowIndex)
            ' winfo carries two things: the question answers (QV… strings, each paired with a Q…
            ' question used for the visibility checks) and the cache of custom-condition results
            ' that all eight rules read and fill.
            Dim winfo As WindowInfo_PB7 = lWinInfos(iCurrentWindowIndex)
            Dim gainfo As GrilleAppInfo_PB7 = lGaInfos(iCurrentWindowIndex)
            ' These four scratch values are shared by every rule. Each rule assigns whatever it
            ' reads from them before using it, so nothing passes between rules through them;
            ' values pass only through pmWindow.
            Dim cff As Single  'computed' field
            Dim clu As String 'cost look up
            Dim qau As String 'q answer unit
            Dim qal As String 'q answer line
            'Set reference to the Window Set Properties
            For wsind As Integer = 0 To iWindowsetCount - 1
                ' The search runs in set order and stops at the first set whose Windows collection
                ' contains this window. A window listed in two sets is therefore matched to the
                ' earlier one.
                If lWsInfos(wsind).windowSet.Windows.Contains(winfo.oWindow) Then
                    wsinfo = lWsInfos(wsind)
                    Exit For
                End If
            Next wsind

            ' Rule 1 adds a colour-dependent hardware price. Its Boolean is an OR of two AND
            ' chains. The first needs series 32 and a visible "Multi-Point Lock" answer, then not
            ' component parts, an exterior door, not a loose frame and not a loose sill. The
            ' second is the same chain for "Multi-Point Lock w/ Dummy Set". Each step after the
            ' first runs only while the Boolean is still True, so the first False stops further
            ' custom-condition calls in that chain.
            Dim condPricing_be2f145a_1 As Boolean
            ' An answer counts only when its question is visible; a hidden question whose answer
            ' is still stored fails this test. The series id, the answer text and the visibility
            ' are all needed before any custom condition is consulted.
            If (winfo.iSeriesID = 32 AndAlso winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                condPricing_be2f145a_1 = True
            Else
                condPricing_be2f145a_1 = False
            End If

            ' The paired flags form a lazy cache. While CFNotSet_IsComponentPartsHardware is True
            ' the condition has not been computed. After the call below stores
            ' CF_IsComponentPartsHardware, the flag is cleared, and every later rule in this
            ' method reads the stored value instead of calling CustomCondition again.
            If condPricing_be2f145a_1 Then
                'This is component parts, no hardware will be charged if it is component parts.  The Exterior Door condition is used for the component.
                If winfo.CFNotSet_IsComponentPartsHardware Then
                    winfo.CF_IsComponentPartsHardware = Me.CustomCondition("IsComponentPartsHardware", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsComponentPartsHardware = False
                End If
                ' Negated, so a True from IsComponentPartsHardware switches the rule off for this
                ' window.
                condPricing_be2f145a_1 = Not winfo.CF_IsComponentPartsHardware
            End If

            ' This step is reached only when the unit is not component parts. Because of that
            ' short circuit, IsExteriorDoor may still be uncomputed here and is filled in on first
            ' need.
            If condPricing_be2f145a_1 Then
                If winfo.CFNotSet_IsExteriorDoor Then
                    winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Not negated: only a unit for which IsExteriorDoor is True keeps the rule alive.
                condPricing_be2f145a_1 = winfo.CF_IsExteriorDoor
            End If

            If condPricing_be2f145a_1 Then
                If winfo.CFNotSet_IsLooseFrame Then
                    winfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrame = False
                End If
                ' Loose frames, and in the next step loose sills, both switch the rule off through
                ' Not.
                condPricing_be2f145a_1 = Not winfo.CF_IsLooseFrame
            End If

            If condPricing_be2f145a_1 Then
                If winfo.CFNotSet_IsLooseSill Then
                    winfo.CF_IsLooseSill = Me.CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseSill = False
                End If
                condPricing_be2f145a_1 = Not winfo.CF_IsLooseSill
            End If


            If Not condPricing_be2f145a_1 Then
                Dim condPricing_a2743f74_66 As Boolean
                If (winfo.iSeriesID = 32 AndAlso winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_a2743f74_66 = True
                Else
                    condPricing_a2743f74_66 = False
                End If

                If condPricing_a2743f74_66 Then
                    'This is component parts, no hardware will be charged if it is component parts.  The Exterior Door condition is used for the component.
                    If winfo.CFNotSet_IsComponentPartsHardware Then
                        winfo.CF_IsComponentPartsHardware = Me.CustomCondition("IsComponentPartsHardware", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsComponentPartsHardware = False
                    End If
                    ' This repeats the component-parts exclusion for the dummy-set answer. The
                    ' cached value is the same one the first chain would have stored.
                    condPricing_a2743f74_66 = Not winfo.CF_IsComponentPartsHardware
                End If

                If condPricing_a2743f74_66 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    ' The exterior-door requirement is the same as in the first alternative.
                    condPricing_a2743f74_66 = winfo.CF_IsExteriorDoor
                End If

                If condPricing_a2743f74_66 Then
                    If winfo.CFNotSet_IsLooseFrame Then
                        winfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseFrame = False
                    End If
                    condPricing_a2743f74_66 = Not winfo.CF_IsLooseFrame
                End If

                If condPricing_a2743f74_66 Then
                    If winfo.CFNotSet_IsLooseSill Then
                        winfo.CF_IsLooseSill = Me.CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseSill = False
                    End If
                    ' The loose-sill exclusion is the last step of the dummy-set chain.
                    condPricing_a2743f74_66 = Not winfo.CF_IsLooseSill
                End If

                ' Copying the alternative's result into the rule flag completes the OR. A True
                ' first chain never reaches this line, so it cannot be overwritten.
                condPricing_be2f145a_1 = condPricing_a2743f74_66
            End If

            If condPricing_be2f145a_1 Then
                ' The lookup key joins the door-hardware answer and the handle-type answer with
                ' "||", for example "Multi-Point Lock||<handle answer>". The hardware colour
                ' answer goes in the unit slot, so the same key can price differently per colour.
                clu = winfo.QV112_HardwareAccessories_DoorHardwareAnswer & "||" & winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer
                qau = winfo.QV107_HardwareAccessories_HardwareColorAnswer
                qal = "Hardware - Vinyl Swing Door Hardware Color 2014"
                ' LookupPricingAttr receives the fixed table name, "0", the key, the unit answer
                ' and the current price book id, and its result is held as a Single.
                cff = Me.DataAccess.LookupPricingAttr(qal, "0", clu, qau, m_iPriceBookID)
                ' dCheck keeps the looked-up amount before the existing Hardware value is added,
                ' so the history shows both the piece added and the new total. Example: a lookup
                ' of 120 with Hardware already at 30 stores 150; the history receives 150 with a
                ' check of 120.
                Dim dCheck As Single = cff
                cff += pmWindow.GetPriceModValue("Hardware")
                pmWindow.SetPriceModValue("Hardware", cff)
                ' "+" matches the additive change. The history is written after SetPriceModValue
                ' with the new total, and each rule in this method passes its own fixed id.
                AddPricingHistory("Hardware", cff, iCurrentWindowIndex, -1, -1, -1, "+", 86068, dCheck, False)
            End If

            ' Rule 2 reuses condPricing_be2f145a_1 but resets it from IsExteriorDoor
            ' unconditionally, so rule 1's outcome has no effect here. No hardware answer is
            ' tested, so this rule can fire for any exterior door that passes the three exclusions
            ' below.
            If winfo.CFNotSet_IsExteriorDoor Then
                winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                winfo.CFNotSet_IsExteriorDoor = False
            End If
            ' IsExteriorDoor is usually cached by now from rule 1. When rule 1 stopped early, for
            ' example on a series other than 32, it is computed here instead.
            condPricing_be2f145a_1 = winfo.CF_IsExteriorDoor

            If condPricing_be2f145a_1 Then
                If winfo.CFNotSet_IsFrenchHinged Then
                    winfo.CF_IsFrenchHinged = Me.CustomCondition("IsFrenchHinged", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsFrenchHinged = False
                End If
                ' French-hinged units are excluded from the venting multiplier.
                condPricing_be2f145a_1 = Not winfo.CF_IsFrenchHinged
            End If

            If condPricing_be2f145a_1 Then
                If winfo.CFNotSet_IsLooseFrame Then
                    winfo.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseFrame = False
                End If
                ' The loose-frame and loose-sill exclusions match those of rule 1, and reuse the
                ' same cached results when rule 1 computed them.
                condPricing_be2f145a_1 = Not winfo.CF_IsLooseFrame
            End If

            If condPricing_be2f145a_1 Then
                If winfo.CFNotSet_IsLooseSill Then
                    winfo.CF_IsLooseSill = Me.CustomCondition("IsLooseSill", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseSill = False
                End If
                condPricing_be2f145a_1 = Not winfo.CF_IsLooseSill
            End If


            If condPricing_be2f145a_1 Then
                ' Hardware is scaled by the venting count returned by CustomValue. This must run
                ' after rule 1 so the colour price added there is scaled too. Example: a venting
                ' count of 2 with Hardware at 150 gives 300. A count of 0 reduces Hardware to 0,
                ' and the later rules never add hardware back except by assignment in rules 7 and
                ' 8.
                cff = Me.CustomValue("ReturnNumberVenting", New NonCS_Pricing.CustomPricingValueParam(pmWindow, m_iPriceBookID))
                ' dCheck records the multiplier, not the product, so the history shows the 2
                ' alongside the new value of 300.
                Dim dCheck As Single = cff
                cff = cff * pmWindow.GetPriceModValue("Hardware")
                pmWindow.SetPriceModValue("Hardware", cff)
                ' "x" matches the multiplicative change.
                AddPricingHistory("Hardware", cff, iCurrentWindowIndex, -1, -1, -1, "x", 86069, dCheck, False)
            End If

            ' Rule 3 sets a negative "Guts Only" credit for multi-point hardware. Its Boolean is
            ' an OR of nine alternatives tried in order. Each alternative begins with a visible
            ' hardware answer and a visible handle-type answer, then ends with one or two custom
            ' conditions, and the first True alternative stops the rest. Unlike rule 1, this rule
            ' checks no series id.
            Dim condPricing_bf6f6da4_3 As Boolean
            If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                condPricing_bf6f6da4_3 = True
            Else
                condPricing_bf6f6da4_3 = False
            End If

            If condPricing_bf6f6da4_3 Then
                ' The handle type is checked only after the hardware answer matched, and its own
                ' question must also be visible. This alternative uses "No Handle - Guts Only";
                ' later ones use the "No Prep - Stat. Appearance" variant.
                condPricing_bf6f6da4_3 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
            End If

            If condPricing_bf6f6da4_3 Then
                If winfo.CFNotSet_IsExteriorDoor Then
                    winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsExteriorDoor = False
                End If
                ' First alternative: "Multi-Point Lock" with a guts-only handle on an exterior
                ' door.
                condPricing_bf6f6da4_3 = winfo.CF_IsExteriorDoor
            End If

            ' Each If Not block adds one more OR alternative. The outer flag is replaced only
            ' while it is False, so a True from an earlier block is never lost to a later False.
            If Not condPricing_bf6f6da4_3 Then
                Dim condPricing_959f6663_16 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_959f6663_16 = True
                Else
                    condPricing_959f6663_16 = False
                End If

                If condPricing_959f6663_16 Then
                    condPricing_959f6663_16 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_959f6663_16 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_959f6663_16 = winfo.CF_IsExteriorDoor
                End If

                ' Second alternative: the same pattern with the two-point flush bolt answer.
                condPricing_bf6f6da4_3 = condPricing_959f6663_16
            End If

            If Not condPricing_bf6f6da4_3 Then
                Dim condPricing_9905a143_96 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_9905a143_96 = True
                Else
                    condPricing_9905a143_96 = False
                End If

                If condPricing_9905a143_96 Then
                    condPricing_9905a143_96 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_9905a143_96 Then
                    If winfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winfo.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    condPricing_9905a143_96 = winfo.CF_IsFoldingDoorOrWindow
                End If

                condPricing_bf6f6da4_3 = condPricing_9905a143_96
            End If

            If Not condPricing_bf6f6da4_3 Then
                Dim condPricing_4011b22e_36 As Boolean
                ' Fourth alternative: the electronic multi-point lock with a guts-only handle on
                ' an exterior door.
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_4011b22e_36 = True
                Else
                    condPricing_4011b22e_36 = False
                End If

                If condPricing_4011b22e_36 Then
                    condPricing_4011b22e_36 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_4011b22e_36 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_4011b22e_36 = winfo.CF_IsExteriorDoor
                End If

                condPricing_bf6f6da4_3 = condPricing_4011b22e_36
            End If

            If Not condPricing_bf6f6da4_3 Then
                Dim condPricing_234775f3_156 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_234775f3_156 = True
                Else
                    condPricing_234775f3_156 = False
                End If

                If condPricing_234775f3_156 Then
                    ' Alternatives five to eight repeat the first four patterns, using the "No
                    ' Prep - Stat. Appearance" handle answer in place of "No Handle - Guts Only".
                    condPricing_234775f3_156 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_234775f3_156 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_234775f3_156 = winfo.CF_IsExteriorDoor
                End If

                condPricing_bf6f6da4_3 = condPricing_234775f3_156
            End If

            If Not condPricing_bf6f6da4_3 Then
                Dim condPricing_fd1a9fd1_216 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_fd1a9fd1_216 = True
                Else
                    condPricing_fd1a9fd1_216 = False
                End If

                If condPricing_fd1a9fd1_216 Then
                    condPricing_fd1a9fd1_216 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_fd1a9fd1_216 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_fd1a9fd1_216 = winfo.CF_IsExteriorDoor
                End If

                condPricing_bf6f6da4_3 = condPricing_fd1a9fd1_216
            End If

            If Not condPricing_bf6f6da4_3 Then
                Dim condPricing_505c8055_276 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_505c8055_276 = True
                Else
                    condPricing_505c8055_276 = False
                End If

                If condPricing_505c8055_276 Then
                    condPricing_505c8055_276 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_505c8055_276 Then
                    If winfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winfo.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    condPricing_505c8055_276 = winfo.CF_IsFoldingDoorOrWindow
                End If

                condPricing_bf6f6da4_3 = condPricing_505c8055_276
            End If

            If Not condPricing_bf6f6da4_3 Then
                Dim condPricing_93a27649_306 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Electronic Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_93a27649_306 = True
                Else
                    condPricing_93a27649_306 = False
                End If

                If condPricing_93a27649_306 Then
                    condPricing_93a27649_306 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_93a27649_306 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_93a27649_306 = winfo.CF_IsExteriorDoor
                End If

                condPricing_bf6f6da4_3 = condPricing_93a27649_306
            End If

            If Not condPricing_bf6f6da4_3 Then
                Dim condPricing_1caf181d_336 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_1caf181d_336 = True
                Else
                    condPricing_1caf181d_336 = False
                End If

                If condPricing_1caf181d_336 Then
                    condPricing_1caf181d_336 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_1caf181d_336 Then
                    ' The last alternative is plain "Multi-Point Lock" with a guts-only handle on
                    ' a pivot door, excluded when IsVistaLuxeAL is True. IsPivotDoor is tested
                    ' first, so IsVistaLuxeAL is computed only for pivot doors.
                    If winfo.CFNotSet_IsPivotDoor Then
                        winfo.CF_IsPivotDoor = Me.CustomCondition("IsPivotDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsPivotDoor = False
                    End If
                    condPricing_1caf181d_336 = winfo.CF_IsPivotDoor
                End If

                If condPricing_1caf181d_336 Then
                    If winfo.CFNotSet_IsVistaLuxeAL Then
                        winfo.CF_IsVistaLuxeAL = Me.CustomCondition("IsVistaLuxeAL", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    condPricing_1caf181d_336 = Not winfo.CF_IsVistaLuxeAL
                End If

                ' Only this final alternative can still turn the flag True at this point; all
                ' eight earlier ones have returned False.
                condPricing_bf6f6da4_3 = condPricing_1caf181d_336
            End If

            If condPricing_bf6f6da4_3 Then
                ' The key here is the unit's pricing-lookup answer with an empty unit string,
                ' unlike rule 1's joined answers and colour.
                clu = winfo.QV16_Unit_PricingLookupAnswer
                qau = String.Empty
                qal = "Hardware - Swing Door M-pt Guts Only 2017"
                cff = Me.DataAccess.LookupPricingAttr(qal, "0", clu, qau, m_iPriceBookID)
                ' The amount is negated so it acts as a deduction. Example: a lookup of 85 stores
                ' -85. dCheck is taken after the negation, so the history shows -85 as both the
                ' value and the check.
                cff = cff * -1
                Dim dCheck As Single = cff
                ' "=" assigns: any Guts Only value already in the container is replaced rather
                ' than accumulated.
                pmWindow.SetPriceModValue("Guts Only", cff)
                AddPricingHistory("Guts Only", cff, iCurrentWindowIndex, -1, -1, -1, "=", 86070, dCheck, False)
            End If

            ' Rule 4 is the single-point counterpart of rule 3. It has eleven alternatives, built
            ' from four single-point hardware answers, the two guts-only handle answers, and the
            ' exterior, folding or pivot-without-VistaLuxeAL tests. No hardware answer appears in
            ' both rule 3 and rule 4, so at most one of the two assigns Guts Only for a given
            ' window.
            Dim condPricing_f86063e9_13 As Boolean
            If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                condPricing_f86063e9_13 = True
            Else
                condPricing_f86063e9_13 = False
            End If

            If condPricing_f86063e9_13 Then
                condPricing_f86063e9_13 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
            End If

            If condPricing_f86063e9_13 Then
                If winfo.CFNotSet_IsExteriorDoor Then
                    winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsExteriorDoor = False
                End If
                condPricing_f86063e9_13 = winfo.CF_IsExteriorDoor
            End If

            If Not condPricing_f86063e9_13 Then
                Dim condPricing_29c1bf7d_46 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_29c1bf7d_46 = True
                Else
                    condPricing_29c1bf7d_46 = False
                End If

                If condPricing_29c1bf7d_46 Then
                    condPricing_29c1bf7d_46 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_29c1bf7d_46 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_29c1bf7d_46 = winfo.CF_IsExteriorDoor
                End If

                condPricing_f86063e9_13 = condPricing_29c1bf7d_46
            End If

            If Not condPricing_f86063e9_13 Then
                Dim condPricing_8c255733_76 As Boolean
                ' The dummy-set answer and the combined flush-bolt-and-dummy answer appear only in
                ' this single-point rule.
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_8c255733_76 = True
                Else
                    condPricing_8c255733_76 = False
                End If

                If condPricing_8c255733_76 Then
                    condPricing_8c255733_76 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_8c255733_76 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_8c255733_76 = winfo.CF_IsExteriorDoor
                End If

                condPricing_f86063e9_13 = condPricing_8c255733_76
            End If

            If Not condPricing_f86063e9_13 Then
                Dim condPricing_881db90f_106 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_881db90f_106 = True
                Else
                    condPricing_881db90f_106 = False
                End If

                If condPricing_881db90f_106 Then
                    condPricing_881db90f_106 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_881db90f_106 Then
                    ' As in rule 3, the folding test replaces the exterior-door test for plain
                    ' "Single Point Lock" with a guts-only handle.
                    If winfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winfo.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    condPricing_881db90f_106 = winfo.CF_IsFoldingDoorOrWindow
                End If

                condPricing_f86063e9_13 = condPricing_881db90f_106
            End If

            If Not condPricing_f86063e9_13 Then
                Dim condPricing_208e3892_136 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_208e3892_136 = True
                Else
                    condPricing_208e3892_136 = False
                End If

                If condPricing_208e3892_136 Then
                    condPricing_208e3892_136 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_208e3892_136 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_208e3892_136 = winfo.CF_IsExteriorDoor
                End If

                condPricing_f86063e9_13 = condPricing_208e3892_136
            End If

            ' From here on the alternatives use the "No Prep - Stat. Appearance" handle answer;
            ' their order mirrors the guts-only alternatives above.
            If Not condPricing_f86063e9_13 Then
                Dim condPricing_c890003a_166 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_c890003a_166 = True
                Else
                    condPricing_c890003a_166 = False
                End If

                If condPricing_c890003a_166 Then
                    condPricing_c890003a_166 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_c890003a_166 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_c890003a_166 = winfo.CF_IsExteriorDoor
                End If

                condPricing_f86063e9_13 = condPricing_c890003a_166
            End If

            If Not condPricing_f86063e9_13 Then
                Dim condPricing_5e2bb981_196 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_5e2bb981_196 = True
                Else
                    condPricing_5e2bb981_196 = False
                End If

                If condPricing_5e2bb981_196 Then
                    condPricing_5e2bb981_196 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_5e2bb981_196 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_5e2bb981_196 = winfo.CF_IsExteriorDoor
                End If

                condPricing_f86063e9_13 = condPricing_5e2bb981_196
            End If

            If Not condPricing_f86063e9_13 Then
                Dim condPricing_f603857a_236 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_f603857a_236 = True
                Else
                    condPricing_f603857a_236 = False
                End If

                If condPricing_f603857a_236 Then
                    condPricing_f603857a_236 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_f603857a_236 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_f603857a_236 = winfo.CF_IsExteriorDoor
                End If

                condPricing_f86063e9_13 = condPricing_f603857a_236
            End If

            If Not condPricing_f86063e9_13 Then
                Dim condPricing_5c4f91dd_276 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_5c4f91dd_276 = True
                Else
                    condPricing_5c4f91dd_276 = False
                End If

                If condPricing_5c4f91dd_276 Then
                    condPricing_5c4f91dd_276 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_5c4f91dd_276 Then
                    If winfo.CFNotSet_IsFoldingDoorOrWindow Then
                        winfo.CF_IsFoldingDoorOrWindow = Me.CustomCondition("IsFoldingDoorOrWindow", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    condPricing_5c4f91dd_276 = winfo.CF_IsFoldingDoorOrWindow
                End If

                condPricing_f86063e9_13 = condPricing_5c4f91dd_276
            End If

            If Not condPricing_f86063e9_13 Then
                Dim condPricing_dd389ef_306 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_dd389ef_306 = True
                Else
                    condPricing_dd389ef_306 = False
                End If

                If condPricing_dd389ef_306 Then
                    condPricing_dd389ef_306 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_dd389ef_306 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_dd389ef_306 = winfo.CF_IsExteriorDoor
                End If

                condPricing_f86063e9_13 = condPricing_dd389ef_306
            End If

            If Not condPricing_f86063e9_13 Then
                Dim condPricing_295ae719_336 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_295ae719_336 = True
                Else
                    condPricing_295ae719_336 = False
                End If

                If condPricing_295ae719_336 Then
                    condPricing_295ae719_336 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_295ae719_336 Then
                    ' Pivot-door alternative, with IsVistaLuxeAL again computed only for pivot
                    ' doors and negated.
                    If winfo.CFNotSet_IsPivotDoor Then
                        winfo.CF_IsPivotDoor = Me.CustomCondition("IsPivotDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsPivotDoor = False
                    End If
                    condPricing_295ae719_336 = winfo.CF_IsPivotDoor
                End If

                If condPricing_295ae719_336 Then
                    If winfo.CFNotSet_IsVistaLuxeAL Then
                        winfo.CF_IsVistaLuxeAL = Me.CustomCondition("IsVistaLuxeAL", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    condPricing_295ae719_336 = Not winfo.CF_IsVistaLuxeAL
                End If

                condPricing_f86063e9_13 = condPricing_295ae719_336
            End If

            If condPricing_f86063e9_13 Then
                clu = winfo.QV16_Unit_PricingLookupAnswer
                qau = String.Empty
                qal = "Hardware - Swing Door Sgl-pt Guts Only 2017"
                ' This rule uses a different table from rule 3, but the steps are the same.
                cff = Me.DataAccess.LookupPricingAttr(qal, "0", clu, qau, m_iPriceBookID)
                ' The same negation as rule 3 applies: a lookup of 60 stores -60 and logs -60 as
                ' the check.
                cff = cff * -1
                Dim dCheck As Single = cff
                pmWindow.SetPriceModValue("Guts Only", cff)
                AddPricingHistory("Guts Only", cff, iCurrentWindowIndex, -1, -1, -1, "=", 86071, dCheck, False)
            End If

            ' Rule 5 multiplies Guts Only by the venting count for multi-point doors. Its four
            ' alternatives are a plain or flush-bolt lock, each with either guts-only handle
            ' answer, on an exterior door. All four are also alternatives of rule 3, so whenever
            ' this rule fires, rule 3 has just assigned Guts Only for this window. Folding, pivot
            ' and electronic-lock cases from rule 3 are not multiplied.
            Dim condPricing_e21ba63c_4 As Boolean
            If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                condPricing_e21ba63c_4 = True
            Else
                condPricing_e21ba63c_4 = False
            End If

            If condPricing_e21ba63c_4 Then
                condPricing_e21ba63c_4 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
            End If

            If condPricing_e21ba63c_4 Then
                If winfo.CFNotSet_IsExteriorDoor Then
                    winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsExteriorDoor = False
                End If
                condPricing_e21ba63c_4 = winfo.CF_IsExteriorDoor
            End If

            If Not condPricing_e21ba63c_4 Then
                Dim condPricing_b38c4b0_29 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_b38c4b0_29 = True
                Else
                    condPricing_b38c4b0_29 = False
                End If

                If condPricing_b38c4b0_29 Then
                    condPricing_b38c4b0_29 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_b38c4b0_29 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_b38c4b0_29 = winfo.CF_IsExteriorDoor
                End If

                ' The flush-bolt variant with the guts-only handle is the second alternative.
                condPricing_e21ba63c_4 = condPricing_b38c4b0_29
            End If

            If Not condPricing_e21ba63c_4 Then
                Dim condPricing_111de829_54 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_111de829_54 = True
                Else
                    condPricing_111de829_54 = False
                End If

                If condPricing_111de829_54 Then
                    condPricing_111de829_54 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_111de829_54 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_111de829_54 = winfo.CF_IsExteriorDoor
                End If

                ' The third and fourth alternatives are the "No Prep - Stat. Appearance" versions
                ' of the first two.
                condPricing_e21ba63c_4 = condPricing_111de829_54
            End If

            If Not condPricing_e21ba63c_4 Then
                Dim condPricing_5cdefc2a_74 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_5cdefc2a_74 = True
                Else
                    condPricing_5cdefc2a_74 = False
                End If

                If condPricing_5cdefc2a_74 Then
                    condPricing_5cdefc2a_74 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_5cdefc2a_74 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_5cdefc2a_74 = winfo.CF_IsExteriorDoor
                End If

                condPricing_e21ba63c_4 = condPricing_5cdefc2a_74
            End If

            If condPricing_e21ba63c_4 Then
                ' The venting count comes from the same CustomValue call as in rule 2, so both
                ' modifiers are scaled by the same factor.
                cff = Me.CustomValue("ReturnNumberVenting", New NonCS_Pricing.CustomPricingValueParam(pmWindow, m_iPriceBookID))
                Dim dCheck As Single = cff
                ' Example: Guts Only at -85 with a venting count of 2 becomes -170, and dCheck
                ' keeps the 2.
                cff = cff * pmWindow.GetPriceModValue("Guts Only")
                pmWindow.SetPriceModValue("Guts Only", cff)
                AddPricingHistory("Guts Only", cff, iCurrentWindowIndex, -1, -1, -1, "x", 86072, dCheck, False)
            End If

            ' Rule 6 adds the "No Prep - Stat. Appearance" surcharge to Guts Only for exterior
            ' doors with a plain or flush-bolt multi-point or single-point lock. Every alternative
            ' is also an alternative of rule 3 or rule 4, so Guts Only was already assigned
            ' earlier in this iteration. Because this rule runs after rule 5, the surcharge itself
            ' is not scaled by venting.
            Dim condPricing_47b5849e_15 As Boolean
            If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                condPricing_47b5849e_15 = True
            Else
                condPricing_47b5849e_15 = False
            End If

            If condPricing_47b5849e_15 Then
                condPricing_47b5849e_15 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
            End If

            If condPricing_47b5849e_15 Then
                If winfo.CFNotSet_IsExteriorDoor Then
                    winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsExteriorDoor = False
                End If
                condPricing_47b5849e_15 = winfo.CF_IsExteriorDoor
            End If

            If Not condPricing_47b5849e_15 Then
                Dim condPricing_2a3ba0cf_40 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_2a3ba0cf_40 = True
                Else
                    condPricing_2a3ba0cf_40 = False
                End If

                If condPricing_2a3ba0cf_40 Then
                    condPricing_2a3ba0cf_40 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_2a3ba0cf_40 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_2a3ba0cf_40 = winfo.CF_IsExteriorDoor
                End If

                condPricing_47b5849e_15 = condPricing_2a3ba0cf_40
            End If

            ' The single-point alternatives come next; for these, rule 5 did not multiply the
            ' credit beforehand.
            If Not condPricing_47b5849e_15 Then
                Dim condPricing_2b501f79_78 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_2b501f79_78 = True
                Else
                    condPricing_2b501f79_78 = False
                End If

                If condPricing_2b501f79_78 Then
                    condPricing_2b501f79_78 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_2b501f79_78 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_2b501f79_78 = winfo.CF_IsExteriorDoor
                End If

                condPricing_47b5849e_15 = condPricing_2b501f79_78
            End If

            If Not condPricing_47b5849e_15 Then
                Dim condPricing_bc0f7259_116 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_bc0f7259_116 = True
                Else
                    condPricing_bc0f7259_116 = False
                End If

                If condPricing_bc0f7259_116 Then
                    condPricing_bc0f7259_116 = (winfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso Me.IsVisible(winfo.Q113_HardwareAccessories_DoorHandleType))
                End If

                If condPricing_bc0f7259_116 Then
                    If winfo.CFNotSet_IsExteriorDoor Then
                        winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsExteriorDoor = False
                    End If
                    condPricing_bc0f7259_116 = winfo.CF_IsExteriorDoor
                End If

                condPricing_47b5849e_15 = condPricing_bc0f7259_116
            End If

            If condPricing_47b5849e_15 Then
                clu = winfo.QV16_Unit_PricingLookupAnswer
                qau = String.Empty
                qal = "Hardware - Swing Door Guts Only No Prep Stat. Ap."
                ' The surcharge is not negated; it is added to the stored credit.
                cff = Me.DataAccess.LookupPricingAttr(qal, "0", clu, qau, m_iPriceBookID)
                Dim dCheck As Single = cff
                ' Example: -170 plus a lookup of 40 leaves -130, and the history check is 40. For
                ' a single-point lock whose credit is -60, the same lookup gives -20.
                cff = cff + pmWindow.GetPriceModValue("Guts Only")
                pmWindow.SetPriceModValue("Guts Only", cff)
                AddPricingHistory("Guts Only", cff, iCurrentWindowIndex, -1, -1, -1, "+", 86073, dCheck, False)
            End If

            ' Rule 7 reuses condPricing_be2f145a_1 and resets it. The inline If takes
            ' IsExteriorDoor only when the "Single Point Prep Apply Guts" answer is visible, and
            ' sets False otherwise, so no custom condition runs for other answers. Next,
            ' IsLooseSash must hold. The fallback alternative drops the exterior-door test and
            ' needs loose sash, pivot door and not VistaLuxeAL instead.
            If winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep Apply Guts" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware) Then
                If winfo.CFNotSet_IsExteriorDoor Then
                    winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsExteriorDoor = False
                End If
                condPricing_be2f145a_1 = winfo.CF_IsExteriorDoor
            Else
                condPricing_be2f145a_1 = False
            End If

            If condPricing_be2f145a_1 Then
                If winfo.CFNotSet_IsLooseSash Then
                    winfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseSash = False
                End If
                ' Unlike the earlier exclusions, a loose sash is required here rather than
                ' excluded.
                condPricing_be2f145a_1 = winfo.CF_IsLooseSash
            End If

            If Not condPricing_be2f145a_1 Then
                Dim condPricing_e4c9a0_14 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep Apply Guts" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_e4c9a0_14 = True
                Else
                    condPricing_e4c9a0_14 = False
                End If

                If condPricing_e4c9a0_14 Then
                    If winfo.CFNotSet_IsLooseSash Then
                        winfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseSash = False
                    End If
                    ' IsLooseSash is cached by the first chain whenever the unit was exterior.
                    ' Otherwise it is computed here.
                    condPricing_e4c9a0_14 = winfo.CF_IsLooseSash
                End If

                If condPricing_e4c9a0_14 Then
                    If winfo.CFNotSet_IsPivotDoor Then
                        winfo.CF_IsPivotDoor = Me.CustomCondition("IsPivotDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsPivotDoor = False
                    End If
                    condPricing_e4c9a0_14 = winfo.CF_IsPivotDoor
                End If

                If condPricing_e4c9a0_14 Then
                    If winfo.CFNotSet_IsVistaLuxeAL Then
                        winfo.CF_IsVistaLuxeAL = Me.CustomCondition("IsVistaLuxeAL", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    condPricing_e4c9a0_14 = Not winfo.CF_IsVistaLuxeAL
                End If

                condPricing_be2f145a_1 = condPricing_e4c9a0_14
            End If


            ' The key is the unit pricing-lookup answer with an empty unit string, priced from the
            ' single-point sash table.
            If condPricing_be2f145a_1 Then
                clu = winfo.QV16_Unit_PricingLookupAnswer
                qau = String.Empty
                qal = "Hardware - Swing Dr Sash Sgl Pt Guts 2017"
                cff = Me.DataAccess.LookupPricingAttr(qal, "0", clu, qau, m_iPriceBookID)
                Dim dCheck As Single = cff
                ' Hardware is assigned, not added, so the table price replaces whatever the
                ' container already held. That includes a value rule 2 may have scaled for this
                ' exterior door. Rule 1 cannot have fired, because its hardware answers differ
                ' from this one.
                pmWindow.SetPriceModValue("Hardware", cff)
                AddPricingHistory("Hardware", cff, iCurrentWindowIndex, -1, -1, -1, "=", 86074, dCheck, False)
            End If


            ' Rule 8 mirrors rule 7 for "Multi-Point Prep Apply Guts", with one extra step on the
            ' exterior-door path: an inactive sash turns the rule off before the loose-sash test.
            ' The two answers differ, so rules 7 and 8 never both assign Hardware for one window.
            If winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep Apply Guts" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware) Then
                If winfo.CFNotSet_IsExteriorDoor Then
                    winfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsExteriorDoor = False
                End If
                condPricing_be2f145a_1 = winfo.CF_IsExteriorDoor
            Else
                condPricing_be2f145a_1 = False
            End If

            If condPricing_be2f145a_1 Then
                If winfo.CFNotSet_IsInactiveSash Then
                    winfo.CF_IsInactiveSash = Me.CustomCondition("IsInactiveSash", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsInactiveSash = False
                End If
                ' Example: an exterior door with an inactive sash becomes False here, so
                ' IsLooseSash is not computed in this chain. The fallback alternative then
                ' computes it and can still qualify the unit through a pivot door.
                condPricing_be2f145a_1 = Not winfo.CF_IsInactiveSash
            End If

            If condPricing_be2f145a_1 Then
                If winfo.CFNotSet_IsLooseSash Then
                    winfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                    winfo.CFNotSet_IsLooseSash = False
                End If
                condPricing_be2f145a_1 = winfo.CF_IsLooseSash
            End If

            ' The fallback has the same shape as in rule 7: loose sash, pivot door and not
            ' VistaLuxeAL, with no exterior or inactive-sash test.
            If Not condPricing_be2f145a_1 Then
                Dim condPricing_5cbddcf_14 As Boolean
                If (winfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep Apply Guts" AndAlso Me.IsVisible(winfo.Q112_HardwareAccessories_DoorHardware)) Then
                    condPricing_5cbddcf_14 = True
                Else
                    condPricing_5cbddcf_14 = False
                End If

                If condPricing_5cbddcf_14 Then
                    If winfo.CFNotSet_IsLooseSash Then
                        winfo.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsLooseSash = False
                    End If
                    condPricing_5cbddcf_14 = winfo.CF_IsLooseSash
                End If

                If condPricing_5cbddcf_14 Then
                    If winfo.CFNotSet_IsPivotDoor Then
                        winfo.CF_IsPivotDoor = Me.CustomCondition("IsPivotDoor", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsPivotDoor = False
                    End If
                    condPricing_5cbddcf_14 = winfo.CF_IsPivotDoor
                End If

                If condPricing_5cbddcf_14 Then
                    If winfo.CFNotSet_IsVistaLuxeAL Then
                        winfo.CF_IsVistaLuxeAL = Me.CustomCondition("IsVistaLuxeAL", New NonCS_Pricing.CustomPricingConditionParam(pmWindow, m_iPriceBookID))
                        winfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    condPricing_5cbddcf_14 = Not winfo.CF_IsVistaLuxeAL
                End If

                ' As in every OR block, the alternative's result becomes the rule's result only
                ' when the first chain was False.
                condPricing_be2f145a_1 = condPricing_5cbddcf_14
            End If


            If condPricing_be2f145a_1 Then
                clu = winfo.QV16_Unit_PricingLookupAnswer
                qau = String.Empty
                qal = "Hardware - Swing Dr Sash Mpt Guts 2017"
                cff = Me.DataAccess.LookupPricingAttr(qal, "0", clu, qau, m_iPriceBookID)
                Dim dCheck As Single = cff
                ' As in rule 7, "=" replaces any Hardware value already stored for this window,
                ' including one multiplied by rule 2 earlier in this iteration.
                pmWindow.SetPriceModValue("Hardware", cff)
                AddPricingHistory("Hardware", cff, iCurrentWindowIndex, -1, -1, -1, "=", 86075, dCheck, False)
            End If

        Next iCurrentWindowIndex

    End Sub

#End Region 'Price Book: PB7
#End Region
End Class
