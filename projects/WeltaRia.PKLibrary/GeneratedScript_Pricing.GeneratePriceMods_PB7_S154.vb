' Applies hardware and impact price adjustments to each unit in turn. It reads the configurator
' answers on that unit's WindowInfo_PB7 and writes into the unit's price-mod container from
' m_lUnitPriceMods. Each unit goes through a fixed sequence of steps, and each step first builds a
' Boolean gate from answer text, the visibility of the question and named custom conditions. An
' open gate then looks up or computes an amount and adds it to, multiplies, replaces or subtracts
' from the running "Hardware" or "Impact" value. Custom conditions are evaluated lazily and cached
' on the unit through paired CFNotSet_ and CF_ members, and every change is logged through
' AddPricingHistory. Later steps read what earlier ones wrote, so the order of the steps decides
' the final price.
Option Strict Off

Imports System

Imports WeltaRia
Imports VB = Microsoft.VisualBasic

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    ''' <summary>
    ''' Preconditions: m_lUnitPriceMods, lWinInfos and lGaInfos need at least iWindowCount entries,
    ''' and lWsInfos at least iWindowsetCount, or the indexing below raises an index error. With
    ''' iWindowCount at zero the loop body never runs and no price mod changes. Of the remaining
    ''' parameters, only the window-set array, the window array and the grille array are read here,
    ''' and each unit is priced independently of the others.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S154(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7) 'PB7

        ' Both are Single. In every step dBasePrice keeps the amount that step contributes, such
        ' as a looked-up price or a custom value. dNewPrice becomes the running total that is
        ' written back. Both are passed to AddPricingHistory so the log shows the contribution
        ' next to the result.
        Dim dBasePrice As Single, dNewPrice As Single

        Dim tempGrilleAppInfo As GrilleAppInfo_PB7
        Dim strFirstString As String
        Dim strSecondString As String
        Dim strLookupDescription As String

        ' Holds the current unit's price-mod container. Every step reads and writes the "Hardware"
        ' or "Impact" value through it, and it is also handed, with m_iPriceBookID, to every
        ' CustomCondition and CustomValue call for this unit.
        Dim fireDoorHardware As NonCS_Pricing.PriceModContainer
        Dim window As WindowInfo_PB7
        Dim oWinSet As WindowSetInfo_PB7 = Nothing

        Dim windowLoop As Integer
        Dim windowsetLoop As Integer

        ' A single gate reused by every step. Each step starts with a fresh assignment to it, so
        ' the result of one step never leaks into the gate of the next.
        Dim bProceed As Boolean

        For windowLoop = 0 To iWindowCount - 1 'windows
            ' The same loop index picks the unit's container, its window info and its grille info,
            ' so the three collections must line up unit by unit.
            fireDoorHardware = m_lUnitPriceMods(windowLoop)
            window = lWinInfos(windowLoop)

            'Hardware Pricing

            'Group - Hardware
            'Category - Add 2 Wide Production


            tempGrilleAppInfo = lGaInfos(windowLoop)


            ' Finds the first window set whose Windows collection contains this unit's oWindow,
            ' and Exit For stops at that first match.
            For windowsetLoop = 0 To iWindowsetCount - 1
                If lWsInfos(windowsetLoop).windowSet.Windows.Contains(window.oWindow) = True Then
                    oWinSet = lWsInfos(windowsetLoop)
                    Exit For
                End If
            Next

            ' Lazy cache pattern used for every custom condition below. While the CFNotSet_ flag
            ' is True, the condition is computed and stored in the CF_ member and the flag is
            ' cleared. Any later test of the same condition in this method then reads the stored
            ' value instead of calling CustomCondition again.
            If window.CFNotSet_IsBaldwinHandleUpgrade Then
                window.CF_IsBaldwinHandleUpgrade = CustomCondition("IsBaldwinHandleUpgrade", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                window.CFNotSet_IsBaldwinHandleUpgrade = False
            End If
            ' The handle-upgrade step is gated only by the IsBaldwinHandleUpgrade custom
            ' condition. There is no answer-text or visibility test here, unlike the later steps.
            bProceed = window.CF_IsBaldwinHandleUpgrade
            If bProceed Then
                strFirstString = window.QV113_HardwareAccessories_DoorHandleTypeAnswer
                strSecondString = String.Empty
                strLookupDescription = "Hardware - Baldwin Handle Upgrade 2017"
                ' The price is looked up by the description string together with the unit's
                ' door-handle-type answer as the first key. The second key is empty, and
                ' m_iPriceBookID selects the price book.
                dNewPrice = DataAccess.LookupPricingAttr(strLookupDescription, "0", strFirstString, strSecondString, m_iPriceBookID)
                dBasePrice = dNewPrice
                ' The looked-up amount is added onto whatever "Hardware" already holds. For
                ' example, a stored 100 with a lookup of 40 becomes 140.
                dNewPrice += fireDoorHardware.GetPriceModValue("Hardware")
                fireDoorHardware.SetPriceModValue("Hardware", dNewPrice)
                ' Logs the new total with the "+" operator and the step number 85011. The
                ' looked-up amount goes in as the base value, and the window index is followed by
                ' three -1 arguments, as in every history call in this method.
                AddPricingHistory("Hardware", dNewPrice, windowLoop, -1, -1, -1, "+", 85011, dBasePrice, False)
            End If

            ' The finish-upgrade gate is an OR over five colour answers, written as a chain. Each
            ' later colour is tried only when the earlier attempt left bProceed False. Since the
            ' answer can equal at most one literal, the chain amounts to this test: the colour is
            ' one of the five, the colour question is visible, and IsBaldwinFinishUpgrade holds.
            ' That condition is only computed once a colour has matched.
            bProceed = (window.QV107_HardwareAccessories_HardwareColorAnswer = "Rustic Umber" AndAlso IsVisible(window.Q107_HardwareAccessories_HardwareColor))
            If bProceed Then
                If window.CFNotSet_IsBaldwinFinishUpgrade Then
                    window.CF_IsBaldwinFinishUpgrade = CustomCondition("IsBaldwinFinishUpgrade", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsBaldwinFinishUpgrade = False
                End If
                bProceed = window.CF_IsBaldwinFinishUpgrade
            End If
            If Not bProceed Then
                bProceed = (window.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel - PVD" AndAlso IsVisible(window.Q107_HardwareAccessories_HardwareColor))
                If bProceed Then
                    If window.CFNotSet_IsBaldwinFinishUpgrade Then
                        window.CF_IsBaldwinFinishUpgrade = CustomCondition("IsBaldwinFinishUpgrade", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwinFinishUpgrade = False
                    End If
                    bProceed = window.CF_IsBaldwinFinishUpgrade
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV107_HardwareAccessories_HardwareColorAnswer = "Bright Brass - PVD" AndAlso IsVisible(window.Q107_HardwareAccessories_HardwareColor))
                If bProceed Then
                    If window.CFNotSet_IsBaldwinFinishUpgrade Then
                        window.CF_IsBaldwinFinishUpgrade = CustomCondition("IsBaldwinFinishUpgrade", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwinFinishUpgrade = False
                    End If
                    bProceed = window.CF_IsBaldwinFinishUpgrade
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV107_HardwareAccessories_HardwareColorAnswer = "Smoky Gray (Distressed)" AndAlso IsVisible(window.Q107_HardwareAccessories_HardwareColor))
                If bProceed Then
                    If window.CFNotSet_IsBaldwinFinishUpgrade Then
                        window.CF_IsBaldwinFinishUpgrade = CustomCondition("IsBaldwinFinishUpgrade", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwinFinishUpgrade = False
                    End If
                    bProceed = window.CF_IsBaldwinFinishUpgrade
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Brass - PVD" AndAlso IsVisible(window.Q107_HardwareAccessories_HardwareColor))
                If bProceed Then
                    If window.CFNotSet_IsBaldwinFinishUpgrade Then
                        window.CF_IsBaldwinFinishUpgrade = CustomCondition("IsBaldwinFinishUpgrade", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwinFinishUpgrade = False
                    End If
                    bProceed = window.CF_IsBaldwinFinishUpgrade
                End If
            End If
            ' This step is reached only when one of the five colour branches passed both its text
            ' test and the IsBaldwinFinishUpgrade condition.
            If bProceed Then
                strFirstString = window.QV107_HardwareAccessories_HardwareColorAnswer
                strSecondString = String.Empty
                strLookupDescription = "Hardware - Baldwin Finish Upgrade 2017"
                ' The key here is the hardware-colour answer rather than the handle type, so each
                ' listed colour can carry its own price.
                dNewPrice = DataAccess.LookupPricingAttr(strLookupDescription, "0", strFirstString, strSecondString, m_iPriceBookID)
                dBasePrice = dNewPrice
                dNewPrice += fireDoorHardware.GetPriceModValue("Hardware")
                fireDoorHardware.SetPriceModValue("Hardware", dNewPrice)
                ' This adds on top of any handle-upgrade amount from the step above. Continuing
                ' the example, 140 plus a finish lookup of 25 gives 165, logged as step 85012.
                AddPricingHistory("Hardware", dNewPrice, windowLoop, -1, -1, -1, "+", 85012, dBasePrice, False)
            End If

            ' The multiplier step needs IsBaldwin and IsExteriorDoor, and it needs IsFrenchHinged,
            ' IsLooseFrame and IsLooseSill all to be False. AndAlso-style nesting means a
            ' condition is only computed once the earlier ones have passed. IsBaldwin itself is
            ' evaluated for every unit here, because this block is unconditional.
            If window.CFNotSet_IsBaldwin Then
                window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                window.CFNotSet_IsBaldwin = False
            End If
            bProceed = window.CF_IsBaldwin
            If bProceed Then
                If window.CFNotSet_IsExteriorDoor Then
                    window.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsExteriorDoor = False
                End If
                bProceed = window.CF_IsExteriorDoor
            End If
            If bProceed Then
                If window.CFNotSet_IsFrenchHinged Then
                    window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsFrenchHinged = False
                End If
                ' In VB the first = assigns and the second compares, so bProceed is True only when
                ' the unit is not French hinged. The loose frame, loose sill, component kit and
                ' Milenix tests below use the same form.
                bProceed = window.CF_IsFrenchHinged = False
            End If
            If bProceed Then
                If window.CFNotSet_IsLooseFrame Then
                    window.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsLooseFrame = False
                End If
                bProceed = window.CF_IsLooseFrame = False
            End If
            If bProceed Then
                If window.CFNotSet_IsLooseSill Then
                    window.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsLooseSill = False
                End If
                bProceed = window.CF_IsLooseSill = False
            End If
            If bProceed Then
                ' CustomValue supplies a factor rather than a price. dBasePrice therefore records
                ' that factor, and the log shows it with the "x" operator.
                dNewPrice = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(fireDoorHardware, m_iPriceBookID))
                dBasePrice = dNewPrice
                ' The factor multiplies the entire accumulated "Hardware" value, including the
                ' handle and finish amounts added above. With 165 and a factor of 2 the result is
                ' 330, and a factor of 0 would clear the value entirely.
                dNewPrice *= fireDoorHardware.GetPriceModValue("Hardware")
                fireDoorHardware.SetPriceModValue("Hardware", dNewPrice)
                ' The value logged for step 85013 is the product, with the factor as the base
                ' value.
                AddPricingHistory("Hardware", dNewPrice, windowLoop, -1, -1, -1, "x", 85013, dBasePrice, False)
            End If

            ' The replacing step needs one of seven door-hardware answers, with the question
            ' visible, plus IsBaldwin and IsFrenchHinged. The earlier multiplier step needs
            ' IsFrenchHinged to be False, and both read the same cached value, so no unit can pass
            ' both steps in one run.
            bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
            If bProceed Then
                ' IsBaldwin was already computed unconditionally in the multiplier step, so from
                ' here on this check only reads the cached value. The same holds for every later
                ' IsBaldwin check in this method.
                If window.CFNotSet_IsBaldwin Then
                    window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsBaldwin = False
                End If
                bProceed = window.CF_IsBaldwin
            End If
            If bProceed Then
                If window.CFNotSet_IsFrenchHinged Then
                    window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsFrenchHinged = False
                End If
                bProceed = window.CF_IsFrenchHinged
            End If
            ' The fallback chain repeats the same IsBaldwin and IsFrenchHinged tests for each
            ' further lock answer. Since the answer matches at most one literal, the chain amounts
            ' to a membership test over the seven answers.
            If Not bProceed Then
                bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            ' Reached only for a unit where IsBaldwin and IsFrenchHinged are both true and the
            ' door-hardware answer is one of the seven listed.
            If bProceed Then
                strFirstString = window.QV112_HardwareAccessories_DoorHardwareAnswer
                strSecondString = String.Empty
                strLookupDescription = "Hardware - Baldwin Add 2 WIDE 2017"
                ' The lookup is keyed by the door-hardware answer, so each lock variant has its
                ' own price under this description.
                dNewPrice = DataAccess.LookupPricingAttr(strLookupDescription, "0", strFirstString, strSecondString, m_iPriceBookID)
                dBasePrice = dNewPrice
                ' Unlike the steps around it, this one overwrites "Hardware" instead of adding to
                ' it. Any value accumulated earlier for this unit, including handle or finish
                ' upgrades added in the first two steps, is discarded. For example, a stored 65
                ' becomes the looked-up 300.
                fireDoorHardware.SetPriceModValue("Hardware", dNewPrice)
                ' Logged with the "=" operator as step 85016, and here the new total and the base
                ' value are the same number.
                AddPricingHistory("Hardware", dNewPrice, windowLoop, -1, -1, -1, "=", 85016, dBasePrice, False)
            End If

            ' The handle step for French-hinged units is gated by three handle-type answers, a
            ' visible handle question, IsBaldwin and IsFrenchHinged. It uses the same chained OR
            ' form as the lock step above.
            bProceed = (window.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Bristol" AndAlso IsVisible(window.Q113_HardwareAccessories_DoorHandleType))
            If bProceed Then
                If window.CFNotSet_IsBaldwin Then
                    window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsBaldwin = False
                End If
                bProceed = window.CF_IsBaldwin
            End If
            If bProceed Then
                If window.CFNotSet_IsFrenchHinged Then
                    window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsFrenchHinged = False
                End If
                bProceed = window.CF_IsFrenchHinged
            End If
            If Not bProceed Then
                bProceed = (window.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Kensington" AndAlso IsVisible(window.Q113_HardwareAccessories_DoorHandleType))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Richland" AndAlso IsVisible(window.Q113_HardwareAccessories_DoorHandleType))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If bProceed Then
                strFirstString = window.QV113_HardwareAccessories_DoorHandleTypeAnswer
                strSecondString = String.Empty
                strLookupDescription = "Hardware - Baldwin Handle Upgrade 2 WIDE 2017"
                ' The lookup is keyed by the handle-type answer under a description separate from
                ' the one used in the first step.
                dNewPrice = DataAccess.LookupPricingAttr(strLookupDescription, "0", strFirstString, strSecondString, m_iPriceBookID)
                dBasePrice = dNewPrice
                ' This adds onto the value the replacing step may have just set. Continuing the
                ' example, 300 plus 50 gives 350, logged as step 85017.
                dNewPrice += fireDoorHardware.GetPriceModValue("Hardware")
                fireDoorHardware.SetPriceModValue("Hardware", dNewPrice)
                AddPricingHistory("Hardware", dNewPrice, windowLoop, -1, -1, -1, "+", 85017, dBasePrice, False)
            End If

            ' Uses the same five colours as the first finish step, but gated by IsBaldwin and
            ' IsFrenchHinged instead of IsBaldwinFinishUpgrade, with its own lookup description.
            bProceed = (window.QV107_HardwareAccessories_HardwareColorAnswer = "Rustic Umber" AndAlso IsVisible(window.Q107_HardwareAccessories_HardwareColor))
            If bProceed Then
                If window.CFNotSet_IsBaldwin Then
                    window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsBaldwin = False
                End If
                bProceed = window.CF_IsBaldwin
            End If
            If bProceed Then
                If window.CFNotSet_IsFrenchHinged Then
                    window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsFrenchHinged = False
                End If
                bProceed = window.CF_IsFrenchHinged
            End If
            If Not bProceed Then
                bProceed = (window.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel - PVD" AndAlso IsVisible(window.Q107_HardwareAccessories_HardwareColor))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV107_HardwareAccessories_HardwareColorAnswer = "Bright Brass - PVD" AndAlso IsVisible(window.Q107_HardwareAccessories_HardwareColor))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV107_HardwareAccessories_HardwareColorAnswer = "Smoky Gray (Distressed)" AndAlso IsVisible(window.Q107_HardwareAccessories_HardwareColor))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If Not bProceed Then
                bProceed = (window.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Brass - PVD" AndAlso IsVisible(window.Q107_HardwareAccessories_HardwareColor))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If bProceed Then
                strFirstString = window.QV107_HardwareAccessories_HardwareColorAnswer
                strSecondString = String.Empty
                strLookupDescription = "Hardware - Baldwin Finish Upgrade 2 WIDE 2017"
                dNewPrice = DataAccess.LookupPricingAttr(strLookupDescription, "0", strFirstString, strSecondString, m_iPriceBookID)
                dBasePrice = dNewPrice
                ' Adds the colour amount, so 350 plus 30 gives 380, logged as step 85018.
                dNewPrice += fireDoorHardware.GetPriceModValue("Hardware")
                fireDoorHardware.SetPriceModValue("Hardware", dNewPrice)
                AddPricingHistory("Hardware", dNewPrice, windowLoop, -1, -1, -1, "+", 85018, dBasePrice, False)
            End If

            ' This step is a single test with no fallback chain: the answer is "Multi-Point Lock
            ' w/ 2 Point Flush Bolt", the question is visible, and IsBaldwin and IsFrenchHinged
            ' both hold.
            bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
            If bProceed Then
                If window.CFNotSet_IsBaldwin Then
                    window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsBaldwin = False
                End If
                bProceed = window.CF_IsBaldwin
            End If
            If bProceed Then
                If window.CFNotSet_IsFrenchHinged Then
                    window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsFrenchHinged = False
                End If
                bProceed = window.CF_IsFrenchHinged
            End If
            If bProceed Then
                strFirstString = window.QV112_HardwareAccessories_DoorHardwareAnswer
                strSecondString = String.Empty
                strLookupDescription = "Hardware - Baldwin Multi Flush Bolt Decrease 2017"
                dNewPrice = DataAccess.LookupPricingAttr(strLookupDescription, "0", strFirstString, strSecondString, m_iPriceBookID)
                dBasePrice = dNewPrice
                ' The operand order matters here. The looked-up amount is subtracted from the
                ' running value, not the other way round, so 380 with a lookup of 20 gives 360.
                ' The log records 360 with "-" and 20 as the base value.
                dNewPrice = fireDoorHardware.GetPriceModValue("Hardware") - dNewPrice
                fireDoorHardware.SetPriceModValue("Hardware", dNewPrice)
                AddPricingHistory("Hardware", dNewPrice, windowLoop, -1, -1, -1, "-", 85019, dBasePrice, False)
            End If

            ' Two single-point flush-bolt answers open this gate, again only for units where
            ' IsBaldwin and IsFrenchHinged hold.
            bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
            If bProceed Then
                If window.CFNotSet_IsBaldwin Then
                    window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsBaldwin = False
                End If
                bProceed = window.CF_IsBaldwin
            End If
            If bProceed Then
                If window.CFNotSet_IsFrenchHinged Then
                    window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsFrenchHinged = False
                End If
                bProceed = window.CF_IsFrenchHinged
            End If
            If Not bProceed Then
                bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
                If bProceed Then
                    If window.CFNotSet_IsFrenchHinged Then
                        window.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsFrenchHinged = False
                    End If
                    bProceed = window.CF_IsFrenchHinged
                End If
            End If
            If bProceed Then
                strFirstString = window.QV112_HardwareAccessories_DoorHardwareAnswer
                strSecondString = String.Empty
                strLookupDescription = "Hardware - Baldwin Single Flush Bolt Increase 2017"
                dNewPrice = DataAccess.LookupPricingAttr(strLookupDescription, "0", strFirstString, strSecondString, m_iPriceBookID)
                dBasePrice = dNewPrice
                ' Adds the looked-up amount onto the running value and logs it as step 85020.
                dNewPrice += fireDoorHardware.GetPriceModValue("Hardware")
                fireDoorHardware.SetPriceModValue("Hardware", dNewPrice)
                AddPricingHistory("Hardware", dNewPrice, windowLoop, -1, -1, -1, "+", 85020, dBasePrice, False)
            End If

            ' Of the French-hinged style steps, only this one omits the IsFrenchHinged test. It
            ' therefore applies to any unit where IsBaldwin holds and the answer is one of the two
            ' dummy-set answers. "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" is a different
            ' string and does not open this gate.
            bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
            If bProceed Then
                If window.CFNotSet_IsBaldwin Then
                    window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsBaldwin = False
                End If
                bProceed = window.CF_IsBaldwin
            End If
            If Not bProceed Then
                bProceed = (window.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(window.Q112_HardwareAccessories_DoorHardware))
                If bProceed Then
                    If window.CFNotSet_IsBaldwin Then
                        window.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                        window.CFNotSet_IsBaldwin = False
                    End If
                    bProceed = window.CF_IsBaldwin
                End If
            End If
            If bProceed Then
                strFirstString = window.QV112_HardwareAccessories_DoorHardwareAnswer
                strSecondString = String.Empty
                strLookupDescription = "Hardware - Baldwin Dummy Handle Deduct 2017"
                dNewPrice = DataAccess.LookupPricingAttr(strLookupDescription, "0", strFirstString, strSecondString, m_iPriceBookID)
                dBasePrice = dNewPrice
                ' As in the other subtraction step, the looked-up amount is taken off the running
                ' value, and the result is logged with "-" as step 85021.
                dNewPrice = fireDoorHardware.GetPriceModValue("Hardware") - dNewPrice
                fireDoorHardware.SetPriceModValue("Hardware", dNewPrice)
                AddPricingHistory("Hardware", dNewPrice, windowLoop, -1, -1, -1, "-", 85021, dBasePrice, False)
            End If

            'Group - Forgent Impact
            'Category - Purchased Component Part

            '  Forgent Components
            bProceed = (Not window.QV26_Performance_PerformanceAnswer = "Standard Performance" AndAlso IsVisible(window.Q26_Performance_Performance))
            ' In Visual Basic, comparison binds tighter than Not, so the test above reads Not
            ' (answer = "Standard Performance"). It passes for any other answer, including an
            ' empty one, as long as the performance question is visible.
            If bProceed Then
                ' The component-kit condition is negated in the same assign-then-compare form as
                ' the earlier negations, so a component part kit stops this step.
                If window.CFNotSet_IsComponentPartKit Then
                    window.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsComponentPartKit = False
                End If
                bProceed = window.CF_IsComponentPartKit = False
            End If
            If bProceed Then
                If window.CFNotSet_IsForgent Then
                    window.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsForgent = False
                End If
                bProceed = window.CF_IsForgent
            End If
            If bProceed Then
                If window.CFNotSet_IsOtherMilenixItem Then
                    window.CF_IsOtherMilenixItem = CustomCondition("IsOtherMilenixItem", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsOtherMilenixItem = False
                End If
                bProceed = window.CF_IsOtherMilenixItem = False
            End If
            If bProceed Then
                If window.CFNotSet_IsOtherMilenixPart Then
                    window.CF_IsOtherMilenixPart = CustomCondition("IsOtherMilenixPart", New CustomPricingConditionParam(fireDoorHardware, m_iPriceBookID))
                    window.CFNotSet_IsOtherMilenixPart = False
                End If
                bProceed = window.CF_IsOtherMilenixPart = False
            End If
            ' Reached only for a non-standard performance choice on a Forgent unit that is not a
            ' component part kit and not another Milenix item or part.
            If bProceed Then
                ' CustomValue computes the impact amount from the unit's container and price book.
                ' It is added to the separate "Impact" mod, which none of the hardware steps above
                ' touch.
                dNewPrice = CustomValue("ReturnForgentBasePriceByFormulaImpact", New CustomPricingValueParam(fireDoorHardware, m_iPriceBookID))
                dBasePrice = dNewPrice
                dNewPrice += fireDoorHardware.GetPriceModValue("Impact")
                fireDoorHardware.SetPriceModValue("Impact", dNewPrice)
                ' Logged as step 85022 with the "+" operator. The computed impact amount is the
                ' base value, and the new "Impact" total is the result.
                AddPricingHistory("Impact", dNewPrice, windowLoop, -1, -1, -1, "+", 85022, dBasePrice, False)
            End If

        Next 'windowLoop
    End Sub 'GeneratePriceMods_PB7_S154

End Class
