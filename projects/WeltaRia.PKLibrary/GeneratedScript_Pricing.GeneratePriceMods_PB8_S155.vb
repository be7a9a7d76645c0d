' Adds hardware and impact price modifiers to each unit's price-mod container for one price book.
' The method walks the units in index order and runs a fixed sequence of rule blocks against each
' one. A block tests question answers, checks that the question is visible, and checks lazily
' cached custom conditions. When a block fires, it reads a charge from the pricing attribute table
' or a custom value, combines it with the running "Hardware" or "Impact" amount, and writes a
' history entry. Block order matters because later blocks read totals and cached flags that
' earlier blocks left behind.
#If Not PocketKnife Then

Imports ZALDETIA.Foundation.Utility
Imports ZALDETIA.DataServices
Imports ZALDETIA.BusinessLogic
Imports ZALDETIA.Services
Imports ZALDETIA.DataLayer.DataRules
Imports ZALDETIA.DataLayer
Imports ZALDETIA.Services.DataAccess.Utility
#Else
Imports PocketKnife.DataAccessLayer
Imports PocketKnife.ControlsLayer
#End If

Imports ZALDETIA.Language
Imports System.Linq
Imports PKDO = PocketKnife.DataObjects

Partial Public Class GeneratedScript_Pricing
#If Not PocketKnife Then
Inherits NonCS_Pricing
#End If

#Region "Script"

   ''' <summary>
   ''' Runs one fixed pass over the first iWindowCount units. For each unit it pairs
   ''' m_lUnitPriceMods, lWinInfos and lGaInfos by the same index, so each of those must hold at
   ''' least iWindowCount entries. With a count of zero or less, the loop body never runs and no
   ''' price mod changes. The rule blocks inside the loop run in a fixed order. Each block reads the
   ''' current "Hardware" or "Impact" value, changes it, and stores it back, so the final amount
   ''' depends on every block that fired before it.
   ''' </summary>
   <JitInPKCaching>
   Private Sub GeneratePriceMods_PB8_S155(iWindowCount As Integer,
iMullCount As Integer,
iWindowsetCount As Integer,
oWrap As AVSAWrapping,
ByVal wrapProps As WrapInfo_PB8,
ByVal lWsInfos() As WindowSetInfo_PB8,
ByVal lMullInfos() As MullInfo_PB8,
ByVal lWinInfos() As WindowInfo_PB8,
ByVal lGaInfos() As GrilleAppInfo_PB8,
ByVal lGlassInfos()() As GlassInfo_PB8,
ByVal lSlabInfos()() As SlabInfo_PB8,
ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

       ' Holds the answer text of the question that triggered the block. It is passed to
       ' LookupPricingAttr as the lookup key, so the charge depends on the exact answer string,
       ' such as a colour or lock type.
       Dim sDM As String
       Dim sSubcat As String
       ' Holds the attribute table section name for the current block. Each block that fires sets
       ' its own value here before the lookup.
       Dim sSubsubcat As String
       ' Set by the window set search for each unit. When no set contains the unit's window, it is
       ' not reassigned and keeps its earlier value, which starts as Nothing.
       Dim contWs As WindowSetInfo_PB8 = Nothing
       Dim wInfo As WindowInfo_PB8
       Dim gaInfo As GrilleAppInfo_PB8
       ' Holds whether the current answer-driven block should fire. It is reset to False before
       ' each such block so that a True left over from an earlier block cannot trigger the next
       ' one.
       Dim conditionMet As Boolean
       ' Points at the current unit's modifier container. Every Get and SetPriceModValue in the
       ' loop works on this object, so all charges land on the unit at winIndex.
       Dim pm As PriceModContainer
       ' Holds the running amount after it is combined with the current "Hardware" or "Impact"
       ' value. This combined amount is what gets stored.
       Dim dChargeAmt As Single
       ' Holds the raw looked-up or custom value before it is combined. It is passed to
       ' AddPricingHistory next to the combined amount, so the history keeps both the step value
       ' and the new total.
       Dim dChargeAmtBeforeVariable As Single

       Dim wsIndex As Integer

       Dim winIndex As Integer

       ' Handles units one at a time. Flags cached on wInfo for one unit never affect the next
       ' unit, because wInfo is reloaded from lWinInfos at the top of each pass.
       For winIndex = 0 To iWindowCount - 1

           ' Loads the unit's container. Each amount is read back from this container at the
           ' moment a block fires, so the result of each block builds on the blocks before it for
           ' the same unit.
           pm = Me.m_lUnitPriceMods(winIndex)
           wInfo = lWinInfos(winIndex)
           gaInfo = lGaInfos(winIndex)

           ' Scans the window sets in order and stops at the first set whose Windows collection
           ' contains this unit's window. If a window appeared in two sets, only the lower index
           ' would be picked.
           For wsIndex = 0 To iWindowsetCount - 1
               If lWsInfos(wsIndex).windowSet.Windows.Contains(wInfo.oWindow) Then
                   contWs = lWsInfos(wsIndex)
                   Exit For
               End If
           Next

           ' Evaluates the custom condition at most once per unit. The CFNotSet_ flag starts True.
           ' After CustomCondition returns, the result is stored in the CF_ field and the flag is
           ' cleared, so any later read of this condition for the unit reuses the stored value.
           If wInfo.CFNotSet_IsBaldwinHandleUpgrade Then
               wInfo.CF_IsBaldwinHandleUpgrade = CustomCondition("IsBaldwinHandleUpgrade",
                   New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
               wInfo.CFNotSet_IsBaldwinHandleUpgrade = False
           End If
           ' Fires only on the cached handle-upgrade condition. No question answer or visibility
           ' test is applied here, but the lookup key is still the door handle type answer.
           If wInfo.CF_IsBaldwinHandleUpgrade Then
               'Baldwin Handle Upgrade
               sDM = wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer
               sSubcat = String.Empty
               sSubsubcat = "Hardware - Baldwin Handle Upgrade 2017"
               ' Looks up the charge using "0" and an empty subcategory. The only inputs that vary
               ' are the section name, the handle answer and the price book.
               dChargeAmtBeforeVariable = Me.DataAccess.LookupPricingAttr(sSubsubcat, "0", sDM, sSubcat, m_iPriceBookID)
               dChargeAmt = dChargeAmtBeforeVariable
               ' Adds to the existing amount rather than replacing it. For example, with
               ' "Hardware" at 40 and a lookup of 25, the stored value becomes 65.
               dChargeAmt += pm.GetPriceModValue("Hardware")
               pm.SetPriceModValue("Hardware", dChargeAmt)
               ' Records the new total and the raw step value with the "+" operator, winIndex as
               ' the unit, -1 for both other indices, and SubUnitTypes.Unknown. Every block passes
               ' its own distinct constant in the eighth argument.
               AddPricingHistory("Hardware",
                     dChargeAmt,
                     winIndex,
                     -1,
                     SubUnitTypes.Unknown,
                     -1,
                     "+",
                     86738,
                     dChargeAmtBeforeVariable,
                     False)
           End If

           conditionMet = False
           ' The five branches differ only in the colour they match. Each one evaluates the same
           ' cached finish-upgrade condition, so the block fires when any of the listed colours is
           ' chosen on a visible colour question and that condition holds. A colour answer on a
           ' hidden question is ignored.
           If (wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Rustic Umber" AndAlso Me.IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)) Then
               If wInfo.CFNotSet_IsBaldwinFinishUpgrade Then
                   wInfo.CF_IsBaldwinFinishUpgrade = CustomCondition("IsBaldwinFinishUpgrade",
                       New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwinFinishUpgrade = False
               End If
               conditionMet = wInfo.CF_IsBaldwinFinishUpgrade
           ElseIf (wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel - PVD" AndAlso Me.IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)) Then
               If wInfo.CFNotSet_IsBaldwinFinishUpgrade Then
                   wInfo.CF_IsBaldwinFinishUpgrade = CustomCondition("IsBaldwinFinishUpgrade",
                       New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwinFinishUpgrade = False
               End If
               conditionMet = wInfo.CF_IsBaldwinFinishUpgrade
           ElseIf (wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Bright Brass - PVD" AndAlso Me.IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)) Then
               If wInfo.CFNotSet_IsBaldwinFinishUpgrade Then
                   wInfo.CF_IsBaldwinFinishUpgrade = CustomCondition("IsBaldwinFinishUpgrade",
                       New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwinFinishUpgrade = False
               End If
               conditionMet = wInfo.CF_IsBaldwinFinishUpgrade
           ElseIf (wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Smoky Gray (Distressed)" AndAlso Me.IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)) Then
               If wInfo.CFNotSet_IsBaldwinFinishUpgrade Then
                   wInfo.CF_IsBaldwinFinishUpgrade = CustomCondition("IsBaldwinFinishUpgrade",
                       New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwinFinishUpgrade = False
               End If
               conditionMet = wInfo.CF_IsBaldwinFinishUpgrade
           ElseIf (wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Brass - PVD" AndAlso Me.IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)) Then
               If wInfo.CFNotSet_IsBaldwinFinishUpgrade Then
                   wInfo.CF_IsBaldwinFinishUpgrade = CustomCondition("IsBaldwinFinishUpgrade",
                       New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwinFinishUpgrade = False
               End If
               conditionMet = wInfo.CF_IsBaldwinFinishUpgrade
           End If
           ' Adds the finish charge, keyed on the chosen colour text, to whatever "Hardware" total
           ' the handle-upgrade block left. For example, 65 plus a lookup of 30 gives 95.
           If conditionMet Then
               'Baldwin Finish Upgrade
               sDM = wInfo.QV107_HardwareAccessories_HardwareColorAnswer
               sSubcat = String.Empty
               sSubsubcat = "Hardware - Baldwin Finish Upgrade 2017"
               dChargeAmtBeforeVariable = Me.DataAccess.LookupPricingAttr(sSubsubcat, "0", sDM, sSubcat, m_iPriceBookID)
               dChargeAmt = dChargeAmtBeforeVariable
               dChargeAmt += pm.GetPriceModValue("Hardware")
               pm.SetPriceModValue("Hardware", dChargeAmt)
               AddPricingHistory("Hardware",
                     dChargeAmt,
                     winIndex,
                     -1,
                     SubUnitTypes.Unknown,
                     -1,
                     "+",
                     86739,
                     dChargeAmtBeforeVariable,
                     False)
           End If
           ' Evaluates the shared gating condition without checking any answer, so it is cached
           ' for this unit before the chain below and before every later block that tests
           ' CF_IsBaldwin.
           If wInfo.CFNotSet_IsBaldwin Then
               wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                   New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
               wInfo.CFNotSet_IsBaldwin = False
           End If
           ' Starts a short-circuit chain. Each AndAlso stops evaluation as soon as an earlier
           ' flag rules the unit out, so the later custom conditions are only computed, and their
           ' CF_ fields only read, when every earlier link has been set and holds.
           If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsExteriorDoor Then
               wInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor",
                   New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
               wInfo.CFNotSet_IsExteriorDoor = False
           End If
           ' CF_IsExteriorDoor is read here only when CF_IsBaldwin is True, and in that case the
           ' step above has already set it. The same holds for each link below.
           If wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsExteriorDoor AndAlso
              wInfo.CFNotSet_IsFrenchHinged Then
               wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                   New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
               wInfo.CFNotSet_IsFrenchHinged = False
           End If
           ' Requires the unit not to be French hinged. The loose-frame condition is only
           ' evaluated when the hinge test came back False.
           If wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsExteriorDoor AndAlso (Not wInfo.CF_IsFrenchHinged) AndAlso
              wInfo.CFNotSet_IsLooseFrame Then
               wInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame",
                   New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
               wInfo.CFNotSet_IsLooseFrame = False
           End If
           ' Adds the loose-sill exclusion last. It is only evaluated when the frame test also
           ' came back False.
           If wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsExteriorDoor AndAlso (Not wInfo.CF_IsFrenchHinged) AndAlso (Not wInfo.CF_IsLooseFrame) AndAlso
              wInfo.CFNotSet_IsLooseSill Then
               wInfo.CF_IsLooseSill = CustomCondition("IsLooseSill",
                   New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
               wInfo.CFNotSet_IsLooseSill = False
           End If
           ' Fires only when all exclusions are False. This is the one block that multiplies
           ' instead of adding.
           If wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsExteriorDoor AndAlso (Not wInfo.CF_IsFrenchHinged) AndAlso (Not wInfo.CF_IsLooseFrame) AndAlso (Not wInfo.CF_IsLooseSill) Then
               ' Takes the multiplier from a custom value routine rather than the attribute table,
               ' using a value param built from the same container and price book.
               dChargeAmtBeforeVariable = CustomValue("ReturnNumberVenting",
                   New NonCS_Pricing.CustomPricingValueParam(pm, m_iPriceBookID))
               dChargeAmt = dChargeAmtBeforeVariable
               ' Scales the total built so far. For example, "Hardware" at 95 with a returned
               ' value of 2 becomes 190. A return of 0 clears the amount, and the history entry
               ' uses the "x" operator.
               dChargeAmt *= pm.GetPriceModValue("Hardware")
               pm.SetPriceModValue("Hardware", dChargeAmt)
               AddPricingHistory("Hardware",
                     dChargeAmt,
                     winIndex,
                     -1,
                     SubUnitTypes.Unknown,
                     -1,
                     "x",
                     86740,
                     dChargeAmtBeforeVariable,
                     False)
           End If


           conditionMet = False
           ' Each of the seven branches matches one lock answer on a visible door hardware
           ' question. Every branch applies the same two-step test: the cached gating condition,
           ' then French hinged, which is evaluated only if the gating condition holds.
           If (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then
               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               ' Sets the result for this branch. Both flags must be True; if the first is False,
               ' the second is never read.
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           End If
           ' Looks up a charge keyed on the lock answer and assigns it outright. This discards
           ' every "Hardware" amount built by the earlier blocks for this unit.
           If conditionMet Then
               'Baldwin Add 2 WIDE
               sDM = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
               sSubcat = String.Empty
               sSubsubcat = "Hardware - Baldwin Add 2 WIDE 2017"
               dChargeAmtBeforeVariable = Me.DataAccess.LookupPricingAttr(sSubsubcat, "0", sDM, sSubcat, m_iPriceBookID)
               dChargeAmt = dChargeAmtBeforeVariable
               ' Unlike the other blocks, this one does not read the old value. For example, 190
               ' followed by a lookup of 120 leaves 120, and the blocks after it build on that
               ' figure.
               pm.SetPriceModValue("Hardware", dChargeAmt)
               ' Uses the "=" operator so the history shows a replacement rather than an
               ' increment.
               AddPricingHistory("Hardware",
                     dChargeAmt,
                     winIndex,
                     -1,
                     SubUnitTypes.Unknown,
                     -1,
                     "=",
                     86743,
                     dChargeAmtBeforeVariable,
                     False)
           End If

           conditionMet = False
           ' Matches three handle types on a visible handle type question and applies the same
           ' gating and French-hinged test as the lock block.
           If (wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Bristol" AndAlso Me.IsVisible(wInfo.Q113_HardwareAccessories_DoorHandleType)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Kensington" AndAlso Me.IsVisible(wInfo.Q113_HardwareAccessories_DoorHandleType)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Richland" AndAlso Me.IsVisible(wInfo.Q113_HardwareAccessories_DoorHandleType)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           End If
           ' Adds a charge keyed on the handle type text to the amount set by the lock block.
           If conditionMet Then
               'Baldwin Handle Upgrade 2 WIDE
               sDM = wInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer
               sSubcat = String.Empty
               sSubsubcat = "Hardware - Baldwin Handle Upgrade 2 WIDE 2017"
               dChargeAmtBeforeVariable = Me.DataAccess.LookupPricingAttr(sSubsubcat, "0", sDM, sSubcat, m_iPriceBookID)
               dChargeAmt = dChargeAmtBeforeVariable
               ' For example, 120 from the lock block plus a lookup of 45 gives 165.
               dChargeAmt += pm.GetPriceModValue("Hardware")
               pm.SetPriceModValue("Hardware", dChargeAmt)
               AddPricingHistory("Hardware",
                     dChargeAmt,
                     winIndex,
                     -1,
                     SubUnitTypes.Unknown,
                     -1,
                     "+",
                     86744,
                     dChargeAmtBeforeVariable,
                     False)
           End If

           conditionMet = False
           ' Repeats the five colour matches used by the earlier finish block, but gates on the
           ' shared condition and French hinged instead of the finish-upgrade condition. As a
           ' result, one unit can receive both finish charges.
           If (wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Rustic Umber" AndAlso Me.IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel - PVD" AndAlso Me.IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Bright Brass - PVD" AndAlso Me.IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Smoky Gray (Distressed)" AndAlso Me.IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Brass - PVD" AndAlso Me.IsVisible(wInfo.Q107_HardwareAccessories_HardwareColor)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           End If
           ' Adds a second colour-keyed charge from its own section. For example, 165 plus a
           ' lookup of 20 gives 185.
           If conditionMet Then
               'Baldwin Finish Upgrade 2 WIDE
               sDM = wInfo.QV107_HardwareAccessories_HardwareColorAnswer
               sSubcat = String.Empty
               sSubsubcat = "Hardware - Baldwin Finish Upgrade 2 WIDE 2017"
               dChargeAmtBeforeVariable = Me.DataAccess.LookupPricingAttr(sSubsubcat, "0", sDM, sSubcat, m_iPriceBookID)
               dChargeAmt = dChargeAmtBeforeVariable
               dChargeAmt += pm.GetPriceModValue("Hardware")
               pm.SetPriceModValue("Hardware", dChargeAmt)
               AddPricingHistory("Hardware",
                     dChargeAmt,
                     winIndex,
                     -1,
                     SubUnitTypes.Unknown,
                     -1,
                     "+",
                     86745,
                     dChargeAmtBeforeVariable,
                     False)
           End If

           conditionMet = False
           ' Matches a single lock answer, so the subtraction below applies only to that option,
           ' and only when the same two-step test passes.
           If (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           End If
           ' Deducts the looked-up amount from the running total.
           If conditionMet Then
               'Baldwin Multi Flush Bolt Decrease
               sDM = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
               sSubcat = String.Empty
               sSubsubcat = "Hardware - Baldwin Multi Flush Bolt Decrease 2017"
               dChargeAmtBeforeVariable = Me.DataAccess.LookupPricingAttr(sSubsubcat, "0", sDM, sSubcat, m_iPriceBookID)
               dChargeAmt = dChargeAmtBeforeVariable
               ' The lookup result is subtracted from the current amount. For example, 185 minus
               ' 15 gives 170. A negative lookup value would raise the total.
               dChargeAmt = pm.GetPriceModValue("Hardware") - dChargeAmt
               pm.SetPriceModValue("Hardware", dChargeAmt)
               AddPricingHistory("Hardware",
                         dChargeAmt,
                         winIndex,
                         -1,
                         SubUnitTypes.Unknown,
                         -1,
                         "-",
                         86746,
                         dChargeAmtBeforeVariable,
                         False)
           End If

           conditionMet = False
           ' Matches the two single-point lock answers that include a flush bolt, with the same
           ' gating and French-hinged test.
           If (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           ElseIf (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               If wInfo.CF_IsBaldwin AndAlso wInfo.CFNotSet_IsFrenchHinged Then
                   wInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsFrenchHinged = False
               End If
               conditionMet = wInfo.CF_IsBaldwin AndAlso wInfo.CF_IsFrenchHinged
           End If
           ' Adds a charge keyed on the lock answer. For example, 170 plus 25 gives 195.
           If conditionMet Then
               'Baldwin Single Flush Bolt Increase
               sDM = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
               sSubcat = String.Empty
               sSubsubcat = "Hardware - Baldwin Single Flush Bolt Increase 2017"
               dChargeAmtBeforeVariable = Me.DataAccess.LookupPricingAttr(sSubsubcat, "0", sDM, sSubcat, m_iPriceBookID)
               dChargeAmt = dChargeAmtBeforeVariable
               dChargeAmt += pm.GetPriceModValue("Hardware")
               pm.SetPriceModValue("Hardware", dChargeAmt)
               AddPricingHistory("Hardware",
                         dChargeAmt,
                         winIndex,
                         -1,
                         SubUnitTypes.Unknown,
                         -1,
                         "+",
                         86747,
                         dChargeAmtBeforeVariable,
                         False)
           End If

           conditionMet = False
           ' Matches the two dummy set answers. Unlike the blocks above, it only needs the cached
           ' gating condition and does not test French hinged.
           If (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               ' The result is the gating flag alone, already computed for this unit by the block
               ' above or earlier.
               conditionMet = wInfo.CF_IsBaldwin
           ElseIf (wInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso Me.IsVisible(wInfo.Q112_HardwareAccessories_DoorHardware)) Then

               If wInfo.CFNotSet_IsBaldwin Then
                   wInfo.CF_IsBaldwin = CustomCondition("IsBaldwin",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsBaldwin = False
               End If
               conditionMet = wInfo.CF_IsBaldwin
           End If
           ' Subtracts a lock-keyed deduction from the running "Hardware" total using the "-"
           ' operator.
           If conditionMet Then
               'Baldwin Dummy Handle Deduct
               sDM = wInfo.QV112_HardwareAccessories_DoorHardwareAnswer
               sSubcat = String.Empty
               sSubsubcat = "Hardware - Baldwin Dummy Handle Deduct 2017"
               dChargeAmtBeforeVariable = Me.DataAccess.LookupPricingAttr(sSubsubcat, "0", sDM, sSubcat, m_iPriceBookID)
               dChargeAmt = dChargeAmtBeforeVariable
               ' For example, 195 minus a lookup of 30 gives 165.
               dChargeAmt = pm.GetPriceModValue("Hardware") - dChargeAmt
               pm.SetPriceModValue("Hardware", dChargeAmt)
               AddPricingHistory("Hardware",
                         dChargeAmt,
                         winIndex,
                         -1,
                         SubUnitTypes.Unknown,
                         -1,
                         "-",
                         86748,
                         dChargeAmtBeforeVariable,
                         False)
           End If

           ' Applies only when the performance answer differs from the standard one and that
           ' question is visible. It writes to the separate "Impact" modifier, so none of the
           ' "Hardware" math above affects it.
           If (wInfo.QV26_Performance_PerformanceAnswer <> "Standard Performance" AndAlso Me.IsVisible(wInfo.Q26_Performance_Performance)) Then

               ' Caches the component part kit condition first, because every link in the chain
               ' below needs it to be False.
               If wInfo.CFNotSet_IsComponentPartKit Then
                   wInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsComponentPartKit = False
               End If
               ' Component part kits are excluded before IsForgent is evaluated. The Milenix
               ' checks then run only for Forgent units that are still eligible.
               If (Not wInfo.CF_IsComponentPartKit) AndAlso wInfo.CFNotSet_IsForgent Then
                   wInfo.CF_IsForgent = CustomCondition("IsForgent",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsForgent = False
               End If
               ' Evaluates the first exclusion only for units that are not kits and pass the
               ' second condition.
               If (Not wInfo.CF_IsComponentPartKit) AndAlso wInfo.CF_IsForgent AndAlso wInfo.CFNotSet_IsOtherMilenixItem Then
                   wInfo.CF_IsOtherMilenixItem = CustomCondition("IsOtherMilenixItem",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsOtherMilenixItem = False
               End If
               ' Evaluates the second exclusion only when the first exclusion is False, which
               ' keeps each custom condition from running when the result is already decided.
               If (Not wInfo.CF_IsComponentPartKit) AndAlso wInfo.CF_IsForgent AndAlso (Not wInfo.CF_IsOtherMilenixItem) AndAlso
                  wInfo.CFNotSet_IsOtherMilenixPart Then
                   wInfo.CF_IsOtherMilenixPart = CustomCondition("IsOtherMilenixPart",
                           New NonCS_Pricing.CustomPricingConditionParam(pm, m_iPriceBookID))
                   wInfo.CFNotSet_IsOtherMilenixPart = False
               End If
               ' Fires when the unit is not a kit, passes the second condition, and has neither
               ' exclusion set.
               If (Not wInfo.CF_IsComponentPartKit) AndAlso wInfo.CF_IsForgent AndAlso (Not wInfo.CF_IsOtherMilenixItem) AndAlso (Not wInfo.CF_IsOtherMilenixPart) Then
                   'Add Forgent base price by formula, impact
                   dChargeAmtBeforeVariable = CustomValue("ReturnForgentBasePriceByFormulaImpact",
                       New NonCS_Pricing.CustomPricingValueParam(pm, m_iPriceBookID))
                   ' The impact value comes from a custom value routine, not a table lookup, and
                   ' is added to the current "Impact" amount.
                   dChargeAmt = dChargeAmtBeforeVariable
                   ' For example, "Impact" at 0 with a returned value of 310 becomes 310. A second
                   ' call on the same container would add again.
                   dChargeAmt += pm.GetPriceModValue("Impact")
                   pm.SetPriceModValue("Impact", dChargeAmt)
                   ' Records the impact change with the "+" operator and its own constant, using
                   ' the same unit and index arguments as the hardware entries.
                   AddPricingHistory("Impact",
                       dChargeAmt,
                       winIndex,
                       -1,
                       SubUnitTypes.Unknown,
                       -1,
                       "+",
                       86749,
                       dChargeAmtBeforeVariable,
                       False)
               End If
           End If
       Next

   End Sub

#End Region

 End Class
