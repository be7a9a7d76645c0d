' Prices the Hardware price mod of each door unit by matching the unit's door-hardware and handle
' answers, plus a set of custom yes/no conditions, against three rules that run in a fixed order.
' For each unit index, the same position is read from the unit price mods, window infos and grille
' infos. Each rule tests the answers first and then the conditions, through a per-unit cache on
' the window info that all three rules share. A matching rule builds a key, looks the price up in
' the current price book, writes it to Hardware and adds a pricing history entry. The Dallas rule
' overwrites Hardware while the other two add to it, so their result also depends on any Hardware
' value set before this method runs.
Imports System.Math
Imports ZALDETIA.ProductionParadigm
Imports ZALDETIA.FormulaInterface
Imports ZALDETIA.FormulaImplementation
Imports ZALDETIA.SymbologyEngine
Imports ZALDETIA.CustomCodeAPI
Imports ZALDETIA.DataManagerClient
Imports ZALDETIA.Language

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Prices door hardware for each unit of price book 8, sub 96. Three rules run in turn per
    ''' unit: a multi-point lock with the Dallas handle, a multi-point lock with a guts-only handle,
    ''' and a no-lock flush-bolt option. Their hardware and handle answers never overlap, so at most
    ''' one rule prices a given unit.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S96(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' price mods for PB 8 sub 96
        Dim dPriceModValue As Single
        ' The unit's price mod is passed into every CustomCondition call and receives the hardware
        ' result.
        Dim oThisPriceMod As NonCS_Pricing.PriceModContainer
        ' Receives each unit's window info in turn; its QV answers, Q questions and CF_ cache
        ' fields drive every rule below.
        Dim oWinInfo As WindowInfo_PB8
        Dim lCurrtypeWinsetInfo As WindowSetInfo_PB8 = Nothing
        Dim lCurrtypeGaInfo As GrilleAppInfo_PB8
        ' Carries the running result of a rule's chain: each step runs only while it is true, and
        ' each new rule resets it from its own answer test.
        Dim bCond As Boolean
        ' Read only by the Dallas rule, where the hardware color becomes one of the lookup
        ' columns.
        Dim strHWColor As String
        Dim strHardware As String
        ' Always set to an empty string before use; the guts-only and no-lock lookups pass it as
        ' their last lookup column.
        Dim strDoorHandle As String
        ' Holds the fixed price-book key that picks which hardware table a rule reads; each of the
        ' three rules uses its own key.
        Dim strHardwareKey As String
        ' Starts as the looked-up price and, in the additive rules, becomes the running Hardware
        ' total, while dPriceModValue keeps the plain looked-up amount for the history entry.
        Dim dHardwareAttrValue As Single

        ' Unit price mods, window infos and grille infos are read by the same index, so each array
        ' must hold at least iWindowCount entries. A count of zero prices nothing.
        For iWindow = 0 To iWindowCount - 1
            ' Every SetPriceModValue and GetPriceModValue below goes through this price mod, and
            ' it is also the value handed to each custom condition, so the conditions see the same
            ' unit that is being priced.
            oThisPriceMod = Me.m_lUnitPriceMods(iWindow)
            ' Conditions cached on this variable are shared by all three rules for the current
            ' unit, which is what lets a later rule skip a CustomCondition call an earlier rule
            ' already made.
            oWinInfo = lWinInfos(iWindow)
            lCurrtypeGaInfo = lGaInfos(iWindow)

            ' find the windowset
            For iWindowset = 0 To iWindowsetCount - 1
                ' The first windowset that contains the unit wins.
                If lWsInfos(iWindowset).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    lCurrtypeWinsetInfo = lWsInfos(iWindowset)
                    Exit For
                End If
            Next

            '''''''''''''''''''''''''''''''''''begin pricemod stuff''''''''''''''''''''''''''''''''''''


            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' modified Hardware: Multi-Point Lock w/ Dallas Handle
            ' Window\HardwareAccessories_DoorHardware\Question
            ' CF_VB_IsVisible(Window\HardwareAccessories_DoorHardware\Question)
            ' window\HardwareAccessories_DoorHandleType\Answer = Dallas
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            bCond = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) AndAlso (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType))

            ' CustomCondition results are cached on the window info. The CFNotSet flag starts set;
            ' the first check stores the result in CF_ and clears the flag, and every later rule
            ' for the same unit reads the stored value. Keep the store and the flag clear
            ' together, since any later rule trusts CF_ once the flag is clear.
            If bCond Then
                ' A condition is only evaluated when every earlier test in the chain passed, so a
                ' unit whose answers do not match never calls CustomCondition here.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    ' The parameter object is built only when the cache is empty, so a unit that
                    ' already has this result costs neither the object nor the call. Every call
                    ' passes the same unit price mod and the current price book.
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' A false exterior-door result ends this chain here, so IsFrenchHinged and the
                ' rest stay unevaluated and may still be evaluated by a later rule that reaches
                ' them.
                bCond = oWinInfo.CF_IsExteriorDoor
            End If
            If bCond Then
                ' As in every cached check, the flag is cleared only after the call returns, so if
                ' CustomCondition throws, the flag stays set and a later attempt calls it again.
                If oWinInfo.CFNotSet_IsFrenchHinged Then
                    oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' For example, a Multi-Point Lock unit with the Dallas handle that is an exterior
                ' door but not French hinged stops here after two CustomCondition calls. The
                ' fallbacks and the later rules then fail on their answer tests, so this method
                ' gives it no Hardware price.
                bCond = oWinInfo.CF_IsFrenchHinged
            End If
            If bCond Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    ' Only a unit that is both an exterior door and French hinged reaches this
                    ' call, which is why loose frame can remain uncached for other units.
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Loose-frame units are excluded, hence the Not; the same applies to loose sill
                ' and vinyl below.
                bCond = Not oWinInfo.CF_IsLooseFrame
            End If
            If bCond Then
                If oWinInfo.CFNotSet_IsLooseSill Then
                    oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSill = False
                End If
                bCond = Not oWinInfo.CF_IsLooseSill
            End If
            If bCond Then
                ' Vinyl is the last check, so it is evaluated only for units that passed all four
                ' earlier conditions.
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' After the Not, bCond is true only for an exterior, French-hinged door that is
                ' not loose framed, not loose silled and not vinyl; together with the answers,
                ' that is the full condition for the Dallas price.
                bCond = Not oWinInfo.CF_IsVinyl
            End If
            ' Each fallback tries the next lock answer. The hardware answers differ, so at most
            ' one alternative can pass its answer test; the rest end false without calling any
            ' condition.
            If Not bCond Then
                ' This test runs even when the first chain failed on a condition rather than on
                ' its answers. A unit answered Multi-Point Lock fails here at once because the
                ' hardware text differs, so no condition is re-evaluated.
                bCond = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) AndAlso (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If bCond Then
                    ' When this alternative does reach its conditions, the first chain must have
                    ' stopped at its answer test, so none of these flags were cleared there; each
                    ' one is evaluated here unless it was cleared before this method.
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCond = oWinInfo.CF_IsExteriorDoor
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCond = oWinInfo.CF_IsFrenchHinged
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseSill
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    ' The condition list for this alternative matches the first chain step for
                    ' step, so a Dummy Set lock with the Dallas handle must meet the same five
                    ' conditions as the plain lock.
                    bCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            If Not bCond Then
                ' Checked only when both earlier alternatives ended false; the flush-bolt answer
                ' makes this the third and last Dallas variant.
                bCond = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) AndAlso (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If bCond Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCond = oWinInfo.CF_IsExteriorDoor
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCond = oWinInfo.CF_IsFrenchHinged
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseSill
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' The Dallas price replaces whatever Hardware already holds instead of adding to it,
            ' which is why the history entry is marked "=".
            If bCond Then
                ' Both answers are read only after a match, since their only use is as columns in
                ' the lookup below.
                strHWColor = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer
                strHardware = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                ' The same key serves all three Dallas variants; the lock answer passed as a
                ' column picks which variant's row is priced.
                strHardwareKey = "Hardware - Swing Door 5-pt Multi-Pt Dallas 2017"
                ' Keyed by hardware color and the lock answer, so each color and lock combination
                ' needs its own row in the price book.
                dHardwareAttrValue = DataAccess.LookupPricingAttr(strHardwareKey, "0", strHWColor, strHardware, m_iPriceBookID)
                ' Kept apart from dHardwareAttrValue so the history entry can record the mod
                ' amount; in this rule the two stay equal.
                dPriceModValue = dHardwareAttrValue
                oThisPriceMod.SetPriceModValue("Hardware", dHardwareAttrValue)
                ' Here the recorded total and the mod amount are the same value, since nothing is
                ' added.
                AddPricingHistory("Hardware", dHardwareAttrValue, iWindow, -1.0F, -1, -1.0F, "=", 87340, dPriceModValue, False)
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' modified Hardware: Multi-Point Lock w/ No Handle
            ' Window\HardwareAccessories_DoorHardware\Question
            ' CF_VB_IsVisible(Window\HardwareAccessories_DoorHardware\Question)
            ' window\HardwareAccessories_DoorHandleType\Answer = No Handle - Guts Only
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            bCond = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) AndAlso (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType))
            ' Rule one's answer test requires the Dallas handle, so for a guts-only unit rule one
            ' cleared none of these flags, and the first evaluation in this method happens here.
            If bCond Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Example: a Multi-Point Lock unit with No Handle - Guts Only that is not an
                ' exterior door makes one CustomCondition call here. The five later alternatives
                ' and the no-lock rule each fail on their answer text, so no further call is made
                ' for it.
                bCond = oWinInfo.CF_IsExteriorDoor
            End If
            If bCond Then
                If oWinInfo.CFNotSet_IsFrenchHinged Then
                    oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchHinged = False
                End If
                bCond = oWinInfo.CF_IsFrenchHinged
            End If
            If bCond Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bCond = Not oWinInfo.CF_IsLooseFrame
            End If
            If bCond Then
                If oWinInfo.CFNotSet_IsLooseSill Then
                    oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSill = False
                End If
                bCond = Not oWinInfo.CF_IsLooseSill
            End If
            If bCond Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bCond = Not oWinInfo.CF_IsVinyl
            End If
            If Not bCond Then
                ' Like the first test in this rule, this one requires both questions to be visible
                ' as well as both answers to match.
                bCond = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) AndAlso (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType))

                If bCond Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCond = oWinInfo.CF_IsExteriorDoor
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCond = oWinInfo.CF_IsFrenchHinged
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseSill
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Each alternative keeps the same condition order as the first test. Reordering would
            ' change which CustomCondition calls run for a unit but not whether it matches, as
            ' long as each condition gives the same result for that unit.
            If Not bCond Then
                ' Third lock answer with the plain guts-only handle; this runs only when the plain
                ' lock and Dummy Set tests both ended false.
                bCond = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) AndAlso (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType))
                If bCond Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCond = oWinInfo.CF_IsExteriorDoor
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCond = oWinInfo.CF_IsFrenchHinged
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseSill
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            If Not bCond Then
                ' The last three alternatives cover the no-prep guts-only handle with each of the
                ' three lock answers.
                bCond = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) AndAlso (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType))
                If bCond Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCond = oWinInfo.CF_IsExteriorDoor
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCond = oWinInfo.CF_IsFrenchHinged
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseSill
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            If Not bCond Then
                ' The six tests in this rule cover every pairing of the three lock answers with
                ' the two guts-only handle answers, each pairing exactly once.
                bCond = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) AndAlso (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType))
                If bCond Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCond = oWinInfo.CF_IsExteriorDoor
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCond = oWinInfo.CF_IsFrenchHinged
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseSill
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            If Not bCond Then
                ' Last of the six pairings; if this one is also false, the unit gets no guts-only
                ' price.
                bCond = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)) AndAlso (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType))
                If bCond Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCond = oWinInfo.CF_IsExteriorDoor
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bCond = oWinInfo.CF_IsFrenchHinged
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseFrame
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bCond = Not oWinInfo.CF_IsLooseSill
                End If
                If bCond Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    ' At this point bCond is true for at most one pairing, and the condition list
                    ' is the same for all six.
                    bCond = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Reached through any one of the six pairings; the lookup does not need to know which
            ' one, since the lock answer is read again here.
            If bCond Then
                ' The lock answer is the only unit-specific lookup column here, so the plain,
                ' Dummy Set and flush-bolt locks each need their own row under this key.
                strHardware = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                ' The handle column is passed empty and no color is passed, so both guts-only
                ' handle answers price the same for a given lock answer, whatever the hardware
                ' color.
                strDoorHandle = String.Empty
                strHardwareKey = "Hardware - Swing Door 5-pt Multi-Pt Guts Only 2017"

                ' The columns differ from the Dallas lookup. There the color comes third and the
                ' lock answer fourth; here the lock answer comes third and the empty handle
                ' fourth, so the meaning of each column depends on the key.
                dHardwareAttrValue = DataAccess.LookupPricingAttr(strHardwareKey, "0", strHardware, strDoorHandle, m_iPriceBookID)
                ' Saved before the addition below, so the history keeps the looked-up amount
                ' rather than the new total.
                dPriceModValue = dHardwareAttrValue

                ' The guts-only price is added to the Hardware value already on the unit. For
                ' example, Hardware already at 40 and a lookup of 125 gives 165; the history
                ' records 165 as the new value and 125 as the amount of this mod.
                dHardwareAttrValue += oThisPriceMod.GetPriceModValue("Hardware")
                oThisPriceMod.SetPriceModValue("Hardware", dHardwareAttrValue)
                ' The history entry is marked "+" because this amount was added to an existing
                ' value.
                AddPricingHistory("Hardware", dHardwareAttrValue, iWindow, -1.0F, -1, -1.0F, "+", 87341, dPriceModValue, False)
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' modified Hardware: No Lock - Bore Options w/ 2 Point Flush Bolt
            ' Window\HardwareAccessories_DoorHardware\Question
            ' CF_VB_IsVisible(Window\HardwareAccessories_DoorHardware\Question)
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            bCond = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "No Lock - Bore Options w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
            ' This rule checks only exterior door, loose frame and loose sill. It does not require
            ' a French-hinged or non-vinyl unit and does not look at the handle answer.
            If bCond Then
                ' For a unit whose hardware answer is the no-lock option, both earlier rules
                ' failed on their answer tests, so these flags are cleared here unless that
                ' happened before this method.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCond = oWinInfo.CF_IsExteriorDoor
            End If
            If bCond Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Example: an exterior no-lock door that is loose framed stops here after two
                ' CustomCondition calls and receives no Hardware price from this method.
                bCond = Not oWinInfo.CF_IsLooseFrame
            End If
            If bCond Then
                If oWinInfo.CFNotSet_IsLooseSill Then
                    oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oThisPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSill = False
                End If
                ' True here means an exterior door that is neither loose framed nor loose silled;
                ' with the answer test, that alone selects the no-lock price.
                bCond = Not oWinInfo.CF_IsLooseSill
            End If
            If bCond Then
                strHardware = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                strDoorHandle = String.Empty
                ' A third key, separate from the two multi-point tables, so the no-lock prices
                ' live in their own rows.
                strHardwareKey = "Hardware - Swing Door No Lock with 2-Pt FB 2017"

                ' Same lookup shape as the guts-only rule: no color and an empty handle column.
                dHardwareAttrValue = DataAccess.LookupPricingAttr(strHardwareKey, "0", strHardware, strDoorHandle, m_iPriceBookID)
                dPriceModValue = dHardwareAttrValue

                ' Additive like the guts-only rule, so it stacks on any Hardware amount set before
                ' this method runs.
                dHardwareAttrValue += oThisPriceMod.GetPriceModValue("Hardware")
                ' For example, a lookup of 90 over an existing Hardware of 15 stores 105. If
                ' Hardware held nothing earlier, the stored total equals the lookup.
                oThisPriceMod.SetPriceModValue("Hardware", dHardwareAttrValue)
                ' Marked "+" and given its own number, distinct from the numbers used by the two
                ' earlier rules, so each rule's entries can be told apart in the history.
                AddPricingHistory("Hardware", dHardwareAttrValue, iWindow, -1.0F, -1, -1.0F, "+", 87342, dPriceModValue, False)
            End If

        Next iWindow
    End Sub

End Class
