Imports System.Math

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
  ''' <summary>
  ''' Runs the pricing tasks for one quote in a fixed order. First come the per-unit glass and
  ''' hardware colour groups, then the wrap-level standoff addon, then the per-unit display and lock
  ''' hardware addons. m_lUnitPriceMods, lWinInfos and lGaInfos are indexed by the same unit
  ''' position, from 0 to iWindowCount - 1. A task that matches sets a named price mod and records
  ''' it in the pricing history. A task that does not match leaves that mod untouched here.
  ''' </summary>
  <JitInPKCachingAttribute()> 
  Private Sub GeneratePriceMods_PB7_S153(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, _
                               ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, _
                               ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    Dim dValue As Single
    Dim dAdder As Single

    Dim odHeader As GrilleAppInfo_PB7
    Dim sHeaderProdLine as String
    Dim sHeaderPrimaryVal as String
    Dim sHeaderSecondaryVal as String
    Dim oSubMod As PriceModContainer
    Dim bCondition As Boolean
    Dim oParentMod As PriceModContainer
    Dim oWinInfo As WindowInfo_PB7

    Dim oTheseWindowSetInfos As WindowSetInfo_PB7 = Nothing

    'Here we declare holders for the various "Info" types.  The names used here MUST match the naming scheme we use
    'in the QuestionBuilderControl, otherwise the lookups into the results in that part of the code will fail because they won't find a 
    'variable with the name we are looking for.
    Dim iIndex as Integer
    Dim iWSIndex as Integer
    Dim iSubIndex as Integer
    Dim oSubMod_Glass As GlassInfo_PB7
    Dim iIdx_37 As Integer
    Dim iIndex_Window As Integer


    For iIndex = 0 to iWindowCount - 1
      oParentMod = m_lUnitPriceMods(iIndex)
      oWinInfo = lWinInfos(iIndex)
      odHeader = lGaInfos(iIndex)

      'Get the associated windowsetinfo
      For iWSIndex = 0 to iWindowsetCount - 1
        ' The search stops at the first window set whose Windows contains this window.
        If lWsInfos(iWSIndex).windowSet.Windows.Contains(oWinInfo.oWindow) Then 'Found the windowset
          oTheseWindowSetInfos = lWsInfos(iWSIndex)
          Exit For
        End If
      Next 

      ' lGlassInfos(iIndex) runs parallel to this unit's glass sub-units. It must be in the same
      ' order and hold at least as many entries, or the index below fails.
      For iSubIndex = 0 to oParentMod.lSubUnits(SubUnitTypes.Glass).Count - 1
        oSubMod = oParentMod.lSubUnits(SubUnitTypes.Glass)(iSubIndex)
        oSubMod_Glass = lGlassInfos(iIndex)(iSubIndex)

            'BEGIN TASK ListView.Glass - Question Group
        If oSubMod_Glass.CFNotSet_IsForgent Then
          ' Each custom condition is computed at most once per info object. The CFNotSet flag is
          ' cleared after the first call, and every later group reads the cached CF value. The
          ' chains short-circuit, so a condition may still be unset when a later group reaches it.
          ' That is why every use checks the flag again instead of assuming an earlier group
          ' filled it.
          oSubMod_Glass.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
          oSubMod_Glass.CFNotSet_IsForgent = False
        End If
        ' The glass chain is an OR of four alternatives, each tried only when the ones before it
        ' failed. They are: Forgent and not RunNewGlass; 4500, FSC sliding door and not
        ' RunNewGlass; 4500, FSC sliding door transom and not RunNewGlass; and a visible "No
        ' Glass" answer on a 4500 sliding door and not RunNewGlass. A set RunNewGlass turns every
        ' branch off.
        bCondition = oSubMod_Glass.CF_IsForgent
        If bCondition Then
          If oSubMod_Glass.CFNotSet_RunNewGlass Then
            oSubMod_Glass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
            oSubMod_Glass.CFNotSet_RunNewGlass = False
          End If
          bCondition = Not oSubMod_Glass.CF_RunNewGlass
        End If
        If Not bCondition Then
          If oSubMod_Glass.CFNotSet_Is4500 Then
            oSubMod_Glass.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
            oSubMod_Glass.CFNotSet_Is4500 = False
          End If
          bCondition = oSubMod_Glass.CF_Is4500
          If bCondition Then
            If oSubMod_Glass.CFNotSet_IsFSCSlidingDoor Then
              oSubMod_Glass.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_IsFSCSlidingDoor = False
            End If
            bCondition = oSubMod_Glass.CF_IsFSCSlidingDoor
          End If
          If bCondition Then
            If oSubMod_Glass.CFNotSet_RunNewGlass Then
              oSubMod_Glass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_RunNewGlass = False
            End If
            bCondition = Not oSubMod_Glass.CF_RunNewGlass
          End If
        End If
        If Not bCondition Then
          If oSubMod_Glass.CFNotSet_Is4500 Then
            oSubMod_Glass.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
            oSubMod_Glass.CFNotSet_Is4500 = False
          End If
          bCondition = oSubMod_Glass.CF_Is4500
          If bCondition Then
            If oSubMod_Glass.CFNotSet_IsFSCSlidingDoorTransom Then
              oSubMod_Glass.CF_IsFSCSlidingDoorTransom = CustomCondition("IsFSCSlidingDoorTransom", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_IsFSCSlidingDoorTransom = False
            End If
            bCondition = oSubMod_Glass.CF_IsFSCSlidingDoorTransom
          End If
          If bCondition Then
            If oSubMod_Glass.CFNotSet_RunNewGlass Then
              oSubMod_Glass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_RunNewGlass = False
            End If
            bCondition = Not oSubMod_Glass.CF_RunNewGlass
          End If
        End If
        If Not bCondition Then
          ' A stored answer counts only while its question is visible, so an answer left on a
          ' hidden question does not price. AndAlso keeps IsVisible from being called when the
          ' answer differs.
          bCondition = oSubMod_Glass.QV277_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oSubMod_Glass.Q277_Glass_Glass)
          If bCondition Then
            If oSubMod_Glass.CFNotSet_Is4500 Then
              oSubMod_Glass.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_Is4500 = False
            End If
            bCondition = oSubMod_Glass.CF_Is4500
          End If
          If bCondition Then
            If oSubMod_Glass.CFNotSet_IsSlidingDoor Then
              oSubMod_Glass.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_IsSlidingDoor = False
            End If
            bCondition = oSubMod_Glass.CF_IsSlidingDoor
          End If
          If bCondition Then
            If oSubMod_Glass.CFNotSet_RunNewGlass Then
              oSubMod_Glass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_RunNewGlass = False
            End If
            bCondition = Not oSubMod_Glass.CF_RunNewGlass
          End If
        End If
        If bCondition Then
          'Call the "ReturnForgentGlassPrice" method in the column formula 
          '.  If the call to the method returned the value of the Glass Price, then put that value into the price mod "Glass".
          dValue = CustomValue("ReturnForgentGlassPrice", New CustomPricingValueParam(oSubMod, m_iPriceBookID))
          ' The history records the looked-up value both as the value and as the adder, with
          ' operation "=".
          dAdder = dValue
          oSubMod.SetPriceModValue("Glass", dValue)
          AddPricingHistory("Glass", dValue, iIndex, iSubIndex, SubUnitTypes.Glass, -1, "=", 85002, dAdder, False)
        End If

        ' This chain repeats the first three alternatives but not the "No Glass" one. A "No Glass"
        ' 4500 sliding door that matches none of the others therefore gets a glass price but no
        ' spacer or preserve price. Every condition here is already cached from the chain above,
        ' so no further custom calls are made for it.
        If oSubMod_Glass.CFNotSet_IsForgent Then
          oSubMod_Glass.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
          oSubMod_Glass.CFNotSet_IsForgent = False
        End If
        bCondition = oSubMod_Glass.CF_IsForgent
        If bCondition Then
          If oSubMod_Glass.CFNotSet_RunNewGlass Then
            oSubMod_Glass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
            oSubMod_Glass.CFNotSet_RunNewGlass = False
          End If
          bCondition = Not oSubMod_Glass.CF_RunNewGlass
        End If
        If Not bCondition Then
          If oSubMod_Glass.CFNotSet_Is4500 Then
            oSubMod_Glass.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
            oSubMod_Glass.CFNotSet_Is4500 = False
          End If
          bCondition = oSubMod_Glass.CF_Is4500
          If bCondition Then
            If oSubMod_Glass.CFNotSet_IsFSCSlidingDoor Then
              oSubMod_Glass.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_IsFSCSlidingDoor = False
            End If
            bCondition = oSubMod_Glass.CF_IsFSCSlidingDoor
          End If
          If bCondition Then
            If oSubMod_Glass.CFNotSet_RunNewGlass Then
              oSubMod_Glass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_RunNewGlass = False
            End If
            bCondition = Not oSubMod_Glass.CF_RunNewGlass
          End If
        End If
        If Not bCondition Then
          If oSubMod_Glass.CFNotSet_Is4500 Then
            oSubMod_Glass.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
            oSubMod_Glass.CFNotSet_Is4500 = False
          End If
          bCondition = oSubMod_Glass.CF_Is4500
          If bCondition Then
            If oSubMod_Glass.CFNotSet_IsFSCSlidingDoorTransom Then
              oSubMod_Glass.CF_IsFSCSlidingDoorTransom = CustomCondition("IsFSCSlidingDoorTransom", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_IsFSCSlidingDoorTransom = False
            End If
            bCondition = oSubMod_Glass.CF_IsFSCSlidingDoorTransom
          End If
          If bCondition Then
            If oSubMod_Glass.CFNotSet_RunNewGlass Then
              oSubMod_Glass.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(oSubMod, m_iPriceBookID))
              oSubMod_Glass.CFNotSet_RunNewGlass = False
            End If
            bCondition = Not oSubMod_Glass.CF_RunNewGlass
          End If
        End If
        If bCondition Then
          'Call the "ReturnForgentGlassSpacerPrice" method in the column formula 
          '.  If the call to the method returned the value of the Glass Spacer Price, then put that value into the price mod "Glass Spacer".
          dValue = CustomValue("ReturnForgentGlassSpacerPrice", New CustomPricingValueParam(oSubMod, m_iPriceBookID))
          dAdder = dValue
          oSubMod.SetPriceModValue("Glass Spacer", dValue)
          AddPricingHistory("Glass Spacer", dValue, iIndex, iSubIndex, SubUnitTypes.Glass, -1, "=", 85003, dAdder, False)
          'Call the "ReturnForgentGlassPreservePrice" method in the column formula 
          '.  If the call to the method returned the value of the Preserve Price, then put that value into the price mod "Preserve".
          dValue = CustomValue("ReturnForgentGlassPreservePrice", New CustomPricingValueParam(oSubMod, m_iPriceBookID))
          dAdder = dValue
          oSubMod.SetPriceModValue("Preserve", dValue)
          AddPricingHistory("Preserve", dValue, iIndex, iSubIndex, SubUnitTypes.Glass, -1, "=", 85004, dAdder, False)
        End If
            'END TASK ListView.Glass - Question Group
      Next

' FOR WINDOWGROUP

      'BEGIN TASK Hardware Color - Question Group
      bCondition = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)
      ' Table 1732 applies when any of these holds: Satin Nickel on a Forgent unit that is neither
      ' awning nor casement; Satin Nickel - PVD on a 4500 FSC sliding door; Matte Black on either
      ' of those two kinds of unit.
      If bCondition Then
        If oWinInfo.CFNotSet_IsAwning Then
          ' Unit-level conditions are built from oParentMod and cached on the WindowInfo. The
          ' glass conditions above are built from the glass sub-unit and cached on the GlassInfo.
          ' The same condition name is therefore evaluated once at each level, with different
          ' input.
          oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsAwning = False
        End If
        bCondition = Not oWinInfo.CF_IsAwning
      End If
      If bCondition Then
        If oWinInfo.CFNotSet_IsCasement Then
          oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsCasement = False
        End If
        bCondition = Not oWinInfo.CF_IsCasement
      End If
      If bCondition Then
        If oWinInfo.CFNotSet_IsForgent Then
          oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsForgent = False
        End If
        bCondition = oWinInfo.CF_IsForgent
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel - PVD" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)
        If bCondition Then
          If oWinInfo.CFNotSet_Is4500 Then
            oWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_Is4500 = False
          End If
          bCondition = oWinInfo.CF_Is4500
        End If
        If bCondition Then
          If oWinInfo.CFNotSet_IsFSCSlidingDoor Then
            oWinInfo.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsFSCSlidingDoor = False
          End If
          bCondition = oWinInfo.CF_IsFSCSlidingDoor
        End If
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Matte Black" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)
        If bCondition Then
          If oWinInfo.CFNotSet_IsAwning Then
            oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsAwning = False
          End If
          bCondition = Not oWinInfo.CF_IsAwning
        End If
        If bCondition Then
          If oWinInfo.CFNotSet_IsCasement Then
            oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsCasement = False
          End If
          bCondition = Not oWinInfo.CF_IsCasement
        End If
        If bCondition Then
          If oWinInfo.CFNotSet_IsForgent Then
            oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsForgent = False
          End If
          bCondition = oWinInfo.CF_IsForgent
        End If
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Matte Black" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)
        If bCondition Then
          If oWinInfo.CFNotSet_Is4500 Then
            oWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_Is4500 = False
          End If
          bCondition = oWinInfo.CF_Is4500
        End If
        If bCondition Then
          If oWinInfo.CFNotSet_IsFSCSlidingDoor Then
            oWinInfo.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsFSCSlidingDoor = False
          End If
          bCondition = oWinInfo.CF_IsFSCSlidingDoor
        End If
      End If
      If bCondition Then
        ' The row key is the product type number as text plus the colour answer. The secondary key
        ' is left empty.
        sHeaderProdLine = CStr(oWinInfo.iPType)
        sHeaderPrimaryVal = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer
        sHeaderSecondaryVal = String.Empty
        'using the current job's pricebook, look up the price mod "Hardware Color" in data table 1732 on the row where 
        'Column 1 = "Product Line Master", 
        'Column 2 = "Hardware Color" 
        'If the look up is successful, set the price mod "Hardware Color" to the value that gets returned.
        dValue = DataAccess.LookupPricingAttr( sHeaderSecondaryVal, "1732", sHeaderProdLine, sHeaderPrimaryVal, m_iPriceBookID)
        dAdder = dValue
        oParentMod.SetPriceModValue("Hardware Color", dValue)
        AddPricingHistory("Hardware Color", dValue, iIndex, -1, SubUnitTypes.None, -1, "=", 85005, dAdder, False)
      End If
            'END TASK Hardware Color - Question Group

      'BEGIN TASK New Door Hardware Color - Question Group
      bCondition = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)
      ' Table 1754 applies to Forgent casements or awnings in Satin Nickel or Matte Black, and to
      ' any Forgent unit in White. It writes the same "Hardware Color" mod as the group above.
      If bCondition Then
        If oWinInfo.CFNotSet_IsCasement Then
          oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsCasement = False
        End If
        bCondition = oWinInfo.CF_IsCasement
      End If
      If bCondition Then
        If oWinInfo.CFNotSet_IsForgent Then
          oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsForgent = False
        End If
        bCondition = oWinInfo.CF_IsForgent
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Matte Black" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)
        If bCondition Then
          If oWinInfo.CFNotSet_IsCasement Then
            oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsCasement = False
          End If
          bCondition = oWinInfo.CF_IsCasement
        End If
        If bCondition Then
          If oWinInfo.CFNotSet_IsForgent Then
            oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsForgent = False
          End If
          bCondition = oWinInfo.CF_IsForgent
        End If
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "White" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)
        If bCondition Then
          If oWinInfo.CFNotSet_IsCasement Then
            oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsCasement = False
          End If
          bCondition = oWinInfo.CF_IsCasement
        End If
        If bCondition Then
          If oWinInfo.CFNotSet_IsForgent Then
            oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsForgent = False
          End If
          bCondition = oWinInfo.CF_IsForgent
        End If
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Satin Nickel" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)
        If bCondition Then
          If oWinInfo.CFNotSet_IsAwning Then
            oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsAwning = False
          End If
          bCondition = oWinInfo.CF_IsAwning
        End If
        If bCondition Then
          If oWinInfo.CFNotSet_IsForgent Then
            oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsForgent = False
          End If
          bCondition = oWinInfo.CF_IsForgent
        End If
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "Matte Black" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)
        If bCondition Then
          If oWinInfo.CFNotSet_IsAwning Then
            oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsAwning = False
          End If
          bCondition = oWinInfo.CF_IsAwning
        End If
        If bCondition Then
          If oWinInfo.CFNotSet_IsForgent Then
            oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsForgent = False
          End If
          bCondition = oWinInfo.CF_IsForgent
        End If
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer = "White" AndAlso IsVisible(oWinInfo.Q107_HardwareAccessories_HardwareColor)
        If bCondition Then
          If oWinInfo.CFNotSet_IsForgent Then
            oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsForgent = False
          End If
          bCondition = oWinInfo.CF_IsForgent
        End If
        If bCondition Then
          If oWinInfo.CFNotSet_IsForgent Then
            oWinInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsForgent = False
          End If
          bCondition = oWinInfo.CF_IsForgent
        End If
      End If
      If bCondition Then
        ' The key parts are the product type as text, the window hardware answer as primary and
        ' the colour answer as secondary.
        sHeaderProdLine = CStr(oWinInfo.iPType)
        sHeaderPrimaryVal = oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer
        sHeaderSecondaryVal = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer
        'using the current job's pricebook, look up the price mod "Hardware Color" in data table 1754 on the row where 
        'Column 1 = "Hardware Color", 
        'Column 2 = "Window Hardware", 
        'Column 3 = "Product Line Master" 
        'If the look up is successful, set the price mod "Hardware Color" to the value that gets returned.
        dValue = DataAccess.LookupPricingAttr( sHeaderSecondaryVal, "1754", sHeaderProdLine, sHeaderPrimaryVal, m_iPriceBookID)
        dAdder = dValue
        oParentMod.SetPriceModValue("Hardware Color", dValue)
        AddPricingHistory("Hardware Color", dValue, iIndex, -1, SubUnitTypes.None, -1, "=", 86492, dAdder, False)
      End If
            'END TASK New Door Hardware Color - Question Group

      'BEGIN TASK Sliding Door Hardware Color - Question Group
      If oWinInfo.CFNotSet_Is4500 Then
        ' This group has no answer test. Every 4500 sliding door is looked up with whatever
        ' colour, handle type and door hardware answers it holds, whether or not those questions
        ' are visible.
        oWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
        oWinInfo.CFNotSet_Is4500 = False
      End If
      bCondition = oWinInfo.CF_Is4500
      If bCondition Then
        If oWinInfo.CFNotSet_IsSlidingDoor Then
          oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsSlidingDoor = False
        End If
        bCondition = oWinInfo.CF_IsSlidingDoor
      End If
      If bCondition Then
        ' The type number and handle type are joined with "||" to match the combined column. For
        ' example, iPType 7 with handle type "Flush" gives "7||Flush", and an empty handle answer
        ' gives "7||".
        sHeaderProdLine = CStr(oWinInfo.iPType) + "||" + oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer
        sHeaderPrimaryVal = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer
        sHeaderSecondaryVal = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
        'using the current job's pricebook, look up the price mod "Hardware Color" in data table 1758 on the row where 
        'Column 1 = "Hardware Color", 
        'Column 2 = "Door Hardware", 
        'Column 3 = "Product Line Master||Sliding Door Handle Type", 
        'Column 4 (which does not contain a column header, therefore not necessary for the lookup), 
        'If the look up is successful, set the price mod "Hardware Color" to the value that gets returned.
        dValue = DataAccess.LookupPricingAttr( sHeaderSecondaryVal, "1758", sHeaderProdLine, sHeaderPrimaryVal, m_iPriceBookID)
        dAdder = dValue
        ' Three groups set "Hardware Color" on the unit and they run in file order. For a unit
        ' that matches more than one of them, the call here is the last one made.
        oParentMod.SetPriceModValue("Hardware Color", dValue)
        AddPricingHistory("Hardware Color", dValue, iIndex, -1, SubUnitTypes.None, -1, "=", 85006, dAdder, False)
      End If
            'END TASK Sliding Door Hardware Color - Question Group

      'BEGIN TASK Sliding Door Additional Handle Color - Question Group
      bCondition = oWinInfo.QV278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLookAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook)
      If bCondition Then
        If oWinInfo.CFNotSet_Is4500 Then
          oWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
          oWinInfo.CFNotSet_Is4500 = False
        End If
        bCondition = oWinInfo.CF_Is4500
      End If
      If bCondition Then
        If oWinInfo.CFNotSet_IsSlidingDoor Then
          oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsSlidingDoor = False
        End If
        bCondition = oWinInfo.CF_IsSlidingDoor
      End If
      If bCondition Then
        ' The row key joins the type number and the additional handle type with "||". For example,
        ' 7 and "Flush" give "7||Flush". The additional handle colour, not the main hardware
        ' colour, picks the primary value.
        sHeaderProdLine = CStr(oWinInfo.iPType) + "||" + oWinInfo.QV280_HardwareAccessories_AdditionalDoorHandleTypeAnswer
        sHeaderPrimaryVal = oWinInfo.QV279_HardwareAccessories_AdditionalDoorHandleColorAnswer
        sHeaderSecondaryVal = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
        'using the current job's pricebook, look up the price mod "Additional Handle Set Color " in data table 1765 on the row where 
        'Column 1 = "Additional Handle Set Color", 
        'Column 2 = "Door Hardware", 
        'Column 3 = "Product Line Master||Additional Door Handle Type", 
        'Column 4 (which does not contain a column header, therefore not necessary for the lookup), 
        'If the look up is successful, set the price mod "Additional Handle Set Color " to the value that gets returned.
        dValue = DataAccess.LookupPricingAttr( sHeaderSecondaryVal, "1765", sHeaderProdLine, sHeaderPrimaryVal, m_iPriceBookID)
        dAdder = dValue
        ' The trailing space is part of the name passed to both this call and the history call, so
        ' the two stay in step.
        oParentMod.SetPriceModValue("Additional Handle Set Color ", dValue)
        AddPricingHistory("Additional Handle Set Color ", dValue, iIndex, -1, SubUnitTypes.None, -1, "=", 86498, dAdder, False)
      End If
            'END TASK Sliding Door Additional Handle Color - Question Group

    Next


    ' The wrap group prices the whole job once and reads entry 0 of lWinInfos, lGaInfos and
    ' lWsInfos. Each of those arrays must hold at least one entry, or the indexing fails.
    oWinInfo = lWinInfos(0)
    odHeader = lGaInfos(0)
    oTheseWindowSetInfos = lWsInfos(0)
' FOR WRAPGROUP

    'BEGIN TASK Standoff Addon - Question Group
    bCondition = wrapProps.QV281_CasingJambsTrim_StandoffAnswer <> "None" AndAlso IsVisible(wrapProps.Q281_CasingJambsTrim_Standoff)
    If bCondition Then
      ' The standoff answer picks the row in table "0", and the header name goes in the secondary
      ' key. An answer of "None" or a hidden question skips pricing.
      sHeaderProdLine = wrapProps.QV281_CasingJambsTrim_StandoffAnswer
      sHeaderPrimaryVal = String.Empty
      sHeaderSecondaryVal = "Standoff Addon"
      'using the current job's pricebook, look up the price mod "Standoff Addon" in data table 0 on the row where 
      'Column = "Standoff Addon", 
      'NOTE: You cannot look up a header if it contains the keyword "This Header Not In Pricebook".  The lookup will still return the value for that header's first data row, so it is recommended that you remove this header.
      'If the look up is successful, set the price mod "Standoff Addon" to the value that gets returned.
      dValue = DataAccess.LookupPricingAttr( sHeaderSecondaryVal, "0", sHeaderProdLine, sHeaderPrimaryVal, m_iPriceBookID)
      dAdder = dValue
      ' The standoff is a job-wide charge. It goes on m_CommonPriceMods and is logged with unit
      ' index -1 rather than against any unit.
      m_CommonPriceMods.SetPriceModValue("Standoff Addon", dValue)
      AddPricingHistory("Standoff Addon", dValue, -1, -1, SubUnitTypes.None, -1, "=", 85007, dAdder, False)
    End If
            'END TASK Standoff Addon - Question Group

    For iIdx_37 = 0 To iWindowCount - 1
      ' This second pass over the units runs after the wrap group, so the standoff addon is set
      ' before any display or lock addon.
      oParentMod = Me.m_lUnitPriceMods(iIdx_37)
      oWinInfo = lWinInfos(iIdx_37)
      odHeader = lGaInfos(iIdx_37)
      'get the window set info if we don't already have it
      For iIndex_Window = 0 To iWindowsetCount - 1
        If lWsInfos(iIndex_Window).windowSet.Windows.Contains(oWinInfo.oWindow) Then 'Found the windowset
          oTheseWindowSetInfos = lWsInfos(iIndex_Window)
          Exit For
        End If
      Next

      'BEGIN TASK Display Unit Addon - Question Group
      bCondition = wrapProps.QV282_CasingJambsTrim_DisplayUnitAnswer = "Tabletop Display" AndAlso IsVisible(wrapProps.Q282_CasingJambsTrim_DisplayUnit)
      ' The display answer belongs to the wrap, so this test gives the same result for every unit.
      ' Each unit still gets its own addon, keyed by its own pricing lookup answer.
      If bCondition Then
        sHeaderProdLine = oWinInfo.QV16_Unit_PricingLookupAnswer
        sHeaderPrimaryVal = String.Empty
        sHeaderSecondaryVal = "Display Unit Addon"
        'using the current job's pricebook, look up the price mod "Display Unit Addon" in data table 0 on the row where 
        'Column = "Display Unit Addon", 
        'If the look up is successful, set the price mod "Display Unit Addon" to the value that gets returned.
        dValue = DataAccess.LookupPricingAttr( sHeaderSecondaryVal, "0", sHeaderProdLine, sHeaderPrimaryVal, m_iPriceBookID)
        dAdder = dValue
        oParentMod.SetPriceModValue("Display Unit Addon", dValue)
        AddPricingHistory("Display Unit Addon", dValue, iIdx_37, -1, SubUnitTypes.None, -1, "=", 85008, dAdder, False)
      End If
            'END TASK Display Unit Addon - Question Group

      'BEGIN TASK Baldwin Hardware - Question Group
      bCondition = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
      ' Any of the four lock answers qualifies, each only on a Baldwin unit and only while the
      ' question is visible. IsBaldwin is cached, so it is evaluated once however many branches
      ' reach it.
      If bCondition Then
        If oWinInfo.CFNotSet_IsBaldwin Then
          oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
          oWinInfo.CFNotSet_IsBaldwin = False
        End If
        bCondition = oWinInfo.CF_IsBaldwin
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
        If bCondition Then
          If oWinInfo.CFNotSet_IsBaldwin Then
            oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsBaldwin = False
          End If
          bCondition = oWinInfo.CF_IsBaldwin
        End If
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
        If bCondition Then
          If oWinInfo.CFNotSet_IsBaldwin Then
            oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsBaldwin = False
          End If
          bCondition = oWinInfo.CF_IsBaldwin
        End If
      End If
      If Not bCondition Then
        bCondition = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
        If bCondition Then
          If oWinInfo.CFNotSet_IsBaldwin Then
            oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oParentMod, m_iPriceBookID))
            oWinInfo.CFNotSet_IsBaldwin = False
          End If
          bCondition = oWinInfo.CF_IsBaldwin
        End If
      End If
      If bCondition Then
        ' The lock answer itself is the row key under the "Hardware - Baldwin Add 2017" header in
        ' table "0".
        sHeaderProdLine = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
        sHeaderPrimaryVal = String.Empty
        sHeaderSecondaryVal = "Hardware - Baldwin Add 2017"
        'using the current job's pricebook, look up the price mod "Hardware" in data table 0 on the row where 
        'Column = "Hardware - Baldwin Add 2017", 
        'NOTE: You cannot look up a header if it contains the keyword "This Header Not In Pricebook".  The lookup will still return the value for that header's first data row, so it is recommended that you remove this header.
        'If the look up is successful, set the price mod "Hardware" to the value that gets returned.
        dValue = DataAccess.LookupPricingAttr( sHeaderSecondaryVal, "0", sHeaderProdLine, sHeaderPrimaryVal, m_iPriceBookID)
        dAdder = dValue
        ' The result goes into the general "Hardware" mod, not a Baldwin-specific name.
        oParentMod.SetPriceModValue("Hardware", dValue)
        AddPricingHistory("Hardware", dValue, iIdx_37, -1, SubUnitTypes.None, -1, "=", 85010, dAdder, False)
      End If
            'END TASK Baldwin Hardware - Question Group
    Next
  End Sub

End Class
