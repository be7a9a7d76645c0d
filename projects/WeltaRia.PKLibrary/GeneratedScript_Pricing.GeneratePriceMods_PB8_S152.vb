' Applies one batch of price-book rules to an order. Each rule tests question answers and custom
' conditions, then writes a value into a named price mod, either on the shared wrap-level
' container or on a unit, glass or slab container, and logs a matching history row. Conditions are
' evaluated lazily through CustomCondition and cached on the info objects with paired CF_ and
' CFNotSet_ fields, so a condition used by several rules is computed once per object. Rules run in
' a fixed sequence: wrap-level rules alternate with passes over the units, and some rules read a
' price mod back before rewriting it, such as Part Price and Hardware Color. Units, info arrays
' and sub-units are matched by index, and some collection-pricing cases are handed to separate
' GeneratePriceMods_PB8_R routines at unit, slab and wrap level.
Partial Public Class GeneratedScript_Pricing
  Inherits NonCS_Pricing


  ''' <summary>
  ''' Receives arrays indexed by unit position, and jagged glass and slab arrays indexed by unit
  ''' then sub-unit, plus counts that bound the unit and window-set loops. Nothing is returned:
  ''' results are written into m_CommonPriceMods, into the containers in m_lUnitPriceMods and their
  ''' sub-units, and into the pricing history through AddPricingHistory.
  ''' </summary>
  <JitInPKCaching()> _
Private Sub GeneratePriceMods_PB8_S152(ByVal iWindowCount As Int32, ByVal iMullCount As Int32, ByVal iWindowsetCount As Int32, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    ' Holds each rule's computed amount, while dPriceBeforeMargin keeps the amount as the rule
    ' produced it before it is combined with an existing price mod; for "=" rules the two are
    ' equal.
    Dim dPrice As Single
    Dim dPriceBeforeMargin As Single
    Dim bCondition As Boolean
    Dim w As Integer
    Dim m As Integer
    Dim g As Integer
    Dim i As Integer
    Dim gIndex As Integer
    Dim sIndex As Integer
    Dim c As Integer
    Dim mIndex As Integer
    Dim s As Integer
    Dim oCurrentUnit As PriceModContainer
    Dim currentWinInfo As WindowInfo_PB8
    Dim currentGlassSeries As GlassInfo_PB8
    Dim currentWindowSet As WindowSetInfo_PB8 = Nothing
    Dim currentGrilleAppInfo As GrilleAppInfo_PB8
    Dim currentSingleSlab As SlabInfo_PB8
    Dim sPriceCode As String
    Dim sColor As String
    Dim sQuestion As String
    Dim oCurGlass As PriceModContainer
    Dim oCurSlab As PriceModContainer
    ' Seeds the current-item variables with the first entries, which requires lWinInfos, lGaInfos
    ' and lWsInfos to each hold at least one element, since reading index 0 of an empty array
    ' throws IndexOutOfRangeException.
    currentWinInfo = lWinInfos(0)
    currentGrilleAppInfo = lGaInfos(0)
    currentWindowSet = lWsInfos(0)

    ' Lazy cache used throughout: CFNotSet_ stays True until the condition has been evaluated
    ' once, and the stored CF_ value is reused afterwards. Clearing the flag right after assigning
    ' is what stops a later rule from calling CustomCondition again for the same object.
    If wrapProps.CFNotSet_IsComponentParts Then
      wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
      wrapProps.CFNotSet_IsComponentParts = False
    End If
    ' Builds the chain not component parts, then not loose glass, then vinyl. Each step runs only
    ' while bCondition is still True, so for component parts IsLooseGlass and IsVinyl are never
    ' evaluated here and their NotSet flags stay True.
    bCondition = Not wrapProps.CF_IsComponentParts
    If bCondition Then
      If wrapProps.CFNotSet_IsLooseGlass Then
        wrapProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
        wrapProps.CFNotSet_IsLooseGlass = False
      End If
      bCondition = Not wrapProps.CF_IsLooseGlass
    End If
    If bCondition Then
      If wrapProps.CFNotSet_IsVinyl Then
        wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
        wrapProps.CFNotSet_IsVinyl = False
      End If
      bCondition = wrapProps.CF_IsVinyl
    End If

    ' Wrap-level rule: the price comes from a named custom value computed against the shared
    ' container and replaces the Prep For Installation mod. Order-wide history rows pass -1 in the
    ' window, sub-unit and type slots.
    If bCondition Then
      dPrice = CustomValue("ReturnPrepForInstallationPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
      dPriceBeforeMargin = dPrice
      m_CommonPriceMods.SetPriceModValue("Prep For Installation", dPrice)
      AddPricingHistory("Prep For Installation", dPrice, -1, -1, -1, -1, "=", 87115, dPriceBeforeMargin, False)
    End If
    ' First per-unit pass. Unit w is priced through m_lUnitPriceMods(w) and described by
    ' lWinInfos(w) and lGaInfos(w), so these must be in the same order and hold at least
    ' iWindowCount entries.
    For w = 0 To iWindowCount - 1
      oCurrentUnit = Me.m_lUnitPriceMods(w)
      currentWinInfo = lWinInfos(w)
      currentGrilleAppInfo = lGaInfos(w)
      ' Linear search for the window set whose Windows list contains this unit's window. The first
      ' match wins; if none matches, currentWindowSet keeps its previous value, which is the
      ' earlier unit's set, or lWsInfos(0) for the first unit.
      For g = 0 To iWindowsetCount - 1
        If lWsInfos(g).windowSet.Windows.Contains(currentWinInfo.oWindow) Then
          currentWindowSet = lWsInfos(g)
          Exit For
        End If
      Next

      ' Unit-level conditions are evaluated against the unit's own container, so the same
      ' condition name can give different results at wrap, unit, glass or slab level.
      If currentWinInfo.CFNotSet_IsInteriorBifoldDoor Then
        currentWinInfo.CF_IsInteriorBifoldDoor = CustomCondition("IsInteriorBifoldDoor", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
        currentWinInfo.CFNotSet_IsInteriorBifoldDoor = False
      End If
      If currentWinInfo.CF_IsInteriorBifoldDoor Then
        dPrice = CustomValue("ReturnSetUpFramePrice", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("Set Up Frame", dPrice)
        AddPricingHistory("Set Up Frame", dPrice, w, -1, -1, -1, "=", 87116, dPriceBeforeMargin, False)
      End If

      ' The answer must match the exact text and the question must be visible, so a hidden
      ' question still holding that answer does not trigger the charge.
      bCondition = currentWinInfo.QV264_Unit_FrameAssemblyAnswer = "Frame Knocked Down" AndAlso IsVisible(currentWinInfo.Q264_Unit_FrameAssembly)
      If bCondition Then
        If currentWinInfo.CFNotSet_IsFoldingWindow Then
          currentWinInfo.CF_IsFoldingWindow = CustomCondition("IsFoldingWindow", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsFoldingWindow = False
        End If
        bCondition = currentWinInfo.CF_IsFoldingWindow
      End If
      If bCondition Then
        ' The lookup is keyed by question text and the unit's pricing-lookup answer, with "0" and
        ' an empty color as the other keys. The result replaces the Frame KD mod.
        sPriceCode = currentWinInfo.QV16_Unit_PricingLookupAnswer
        sColor = String.Empty
        sQuestion = "Folding Window Frame KD 2017"
        dPrice = DataAccess.LookupPricingAttr(sQuestion, "0", sPriceCode, sColor, m_iPriceBookID)
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("Frame KD", dPrice)
        AddPricingHistory("Frame KD", dPrice, w, -1, -1, -1, "=", 87117, dPriceBeforeMargin, False)
      End If

      ' Computes (non-standard bevel AND visible AND sash kit) OR (non-standard bevel AND visible
      ' AND loose jambliner). The bevel test is repeated in the fallback because bCondition may
      ' have gone False only at the sash-kit step. For example, a visible non-standard bevel on a
      ' loose jambliner that is not a sash kit fails the first branch and passes the second.
      bCondition = currentWinInfo.DV78_BottomBevelAnswer <> "Standard Bevel" AndAlso IsVisible(currentWinInfo.D78_BottomBevel)
      If bCondition Then
        If currentWinInfo.CFNotSet_IsSashKit Then
          currentWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsSashKit = False
        End If
        bCondition = currentWinInfo.CF_IsSashKit
      End If
      If Not bCondition Then
        bCondition = currentWinInfo.DV78_BottomBevelAnswer <> "Standard Bevel" AndAlso IsVisible(currentWinInfo.D78_BottomBevel)
        If bCondition Then
          If currentWinInfo.CFNotSet_IsLooseJambliner Then
            currentWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseJambliner = False
          End If
          bCondition = currentWinInfo.CF_IsLooseJambliner
        End If
      End If
      If bCondition Then
        dPrice = CustomValue("ReturnBottomBevelPrice", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("Bottom Bevel", dPrice)
        AddPricingHistory("Bottom Bevel", dPrice, w, -1, -1, -1, "=", 87118, dPriceBeforeMargin, False)
      End If

    Next

    ' Each unit loop leaves the current variables on the last unit, so they are reset to index 0
    ' before the next wrap-level rule, which reads the first unit's answers.
    currentWinInfo = lWinInfos(0)
    currentGrilleAppInfo = lGaInfos(0)
    currentWindowSet = lWsInfos(0)

    ' Order-wide charge gated on a wrap-level question, but priced with the first unit's
    ' pricing-lookup answer as the lookup key. It is stored on the shared container.
    If wrapProps.QV266_Miscellaneous_ScooterAnswer = "Yes" AndAlso IsVisible(wrapProps.Q266_Miscellaneous_Scooter) Then
      sPriceCode = currentWinInfo.QV16_Unit_PricingLookupAnswer
      sColor = String.Empty
      sQuestion = "VistaLuxe 30 x 30 Display Scooter 2017"
      dPrice = DataAccess.LookupPricingAttr(sQuestion, "0", sPriceCode, sColor, m_iPriceBookID)
      dPriceBeforeMargin = dPrice
      Me.m_CommonPriceMods.SetPriceModValue("Scooter", dPrice)
      AddPricingHistory("Scooter", dPrice, -1, -1, -1, -1, "=", 87119, dPriceBeforeMargin, False)
    End If
    For w = 0 To iWindowCount - 1
      oCurrentUnit = Me.m_lUnitPriceMods(w)
      currentWinInfo = lWinInfos(w)
      currentGrilleAppInfo = lGaInfos(w)
      For m = 0 To iWindowsetCount - 1
        If lWsInfos(m).windowSet.Windows.Contains(currentWinInfo.oWindow) Then
          currentWindowSet = lWsInfos(m)
          Exit For
        End If
      Next

      ' Per-unit notes charge: the answer must be exactly "Yes" and the question visible, and the
      ' amount comes from a custom value computed against this unit.
      If currentWinInfo.QV267_Unit_AdditionalUnitNotesAnswer = "Yes" AndAlso IsVisible(currentWinInfo.Q267_Unit_AdditionalUnitNotes) Then
        dPrice = CustomValue("ReturnUnitNotesAddon", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("Unit Notes", dPrice)
        AddPricingHistory("Unit Notes", dPrice, w, -1, -1, -1, "=", 87120, dPriceBeforeMargin, False)
      End If
    Next

    currentWinInfo = lWinInfos(0)
    currentGrilleAppInfo = lGaInfos(0)
    currentWindowSet = lWsInfos(0)

    ' The order-wide administrative charge is keyed to the first unit's internal-use answer only,
    ' with no visibility test. The per-unit rule in the next pass checks each unit's own answer
    ' instead.
    If currentWinInfo.QV268_InternalUse_OrderChangeAnswer = "Yes" Then
      dPrice = CustomValue("ReturnOrderChangeCharge", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
      dPriceBeforeMargin = dPrice
      m_CommonPriceMods.SetPriceModValue("Order Change Administrative Charge", dPrice)
      AddPricingHistory("Order Change Administrative Charge", dPrice, -1, -1, -1, -1, "=", 87121, dPriceBeforeMargin, False)
    End If
    For w = 0 To iWindowCount - 1
      oCurrentUnit = Me.m_lUnitPriceMods(w)
      currentWinInfo = lWinInfos(w)
      currentGrilleAppInfo = lGaInfos(w)
      For i = 0 To iWindowsetCount - 1
        If lWsInfos(i).windowSet.Windows.Contains(currentWinInfo.oWindow) Then
          currentWindowSet = lWsInfos(i)
          Exit For
        End If
      Next

      ' Each unit answering "Yes" gets its own parts charge on its container, separate from the
      ' order-wide charge above.
      If currentWinInfo.QV268_InternalUse_OrderChangeAnswer = "Yes" Then
        dPrice = CustomValue("ReturnMilenixOrderChangeCosts", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("Total Parts Ordered - Charges", dPrice)
        AddPricingHistory("Total Parts Ordered - Charges", dPrice, w, -1, -1, -1, "=", 87122, dPriceBeforeMargin, False)
      End If
    Next

    currentWinInfo = lWinInfos(0)
    currentGrilleAppInfo = lGaInfos(0)
    currentWindowSet = lWsInfos(0)

    ' Order-wide notes charge gated on a wrap-level question and its visibility, computed against
    ' the shared container.
    If wrapProps.QV269_Miscellaneous_AdditionalMullGroupNotesAnswer = "Yes" AndAlso IsVisible(wrapProps.Q269_Miscellaneous_AdditionalMullGroupNotes) Then
      dPrice = CustomValue("ReturnMullGroupNotesAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
      dPriceBeforeMargin = dPrice
      m_CommonPriceMods.SetPriceModValue("Mull Group Notes", dPrice)
      AddPricingHistory("Mull Group Notes", dPrice, -1, -1, -1, -1, "=", 87123, dPriceBeforeMargin, False)
    End If
    For w = 0 To iWindowCount - 1
      oCurrentUnit = Me.m_lUnitPriceMods(w)
      currentWinInfo = lWinInfos(w)
      currentGrilleAppInfo = lGaInfos(w)
      For gIndex = 0 To iWindowsetCount - 1
        If lWsInfos(gIndex).windowSet.Windows.Contains(currentWinInfo.oWindow) Then
          currentWindowSet = lWsInfos(gIndex)
          Exit For
        End If
      Next

      ' This pass applies several unrelated unit rules in sequence. Their order inside the loop
      ' matters wherever a later rule reads a mod that an earlier rule set, as the quantity rule
      ' does with Part Price.
      If currentWinInfo.QV270_SpeciesFinishColor_WoodTreatmentAnswer = "No" Then
        dPrice = CustomValue("ReturnNoWoodTreatmentListPrice", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("No Wood Treatment Addon", dPrice)
        AddPricingHistory("No Wood Treatment Addon", dPrice, w, -1, -1, -1, "=", 86701, dPriceBeforeMargin, False)
      End If
      ' Any of three exact answers triggers the FSC charge. Any other value, including an empty
      ' answer, does not.
      If currentWinInfo.QV271_SpeciesFinishColor_FSCUnitAnswer = "Yes" OrElse currentWinInfo.QV271_SpeciesFinishColor_FSCUnitAnswer = "FSC 100%" OrElse currentWinInfo.QV271_SpeciesFinishColor_FSCUnitAnswer = "FSC MIX CREDIT" Then
        dPrice = CustomValue("ReturnFSCListPrice", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("FSC", dPrice)
        AddPricingHistory("FSC", dPrice, w, -1, -1, -1, "=", 86702, dPriceBeforeMargin, False)
      End If
      ' Glass sub-units are paired by position with lGlassInfos(w)(s), so for unit w the jagged
      ' glass array needs at least as many entries as the container has glass sub-units.
      For s = 0 To oCurrentUnit.lSubUnits(SubUnitTypes.Glass).Count - 1
        oCurGlass = oCurrentUnit.lSubUnits(SubUnitTypes.Glass)(s)
        currentGlassSeries = lGlassInfos(w)(s)

        ' Computes (bead included AND visible AND loose glass AND vinyl) OR (bead included AND
        ' visible AND loose frame AND vinyl). Both branches share the cached IsVinyl for this
        ' glass, evaluated against the glass container, so a non-vinyl glass fails both branches
        ' whichever loose condition holds.
        bCondition = currentGlassSeries.QV82_Glass_GlazingBeadAnswer = "Included" AndAlso IsVisible(currentGlassSeries.Q82_Glass_GlazingBead)
        If bCondition Then
          If currentGlassSeries.CFNotSet_IsLooseGlass Then
            currentGlassSeries.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oCurGlass, m_iPriceBookID))
            currentGlassSeries.CFNotSet_IsLooseGlass = False
          End If
          bCondition = currentGlassSeries.CF_IsLooseGlass
        End If
        If bCondition Then
          If currentGlassSeries.CFNotSet_IsVinyl Then
            currentGlassSeries.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurGlass, m_iPriceBookID))
            currentGlassSeries.CFNotSet_IsVinyl = False
          End If
          bCondition = currentGlassSeries.CF_IsVinyl
        End If
        If Not bCondition Then
          bCondition = currentGlassSeries.QV82_Glass_GlazingBeadAnswer = "Included" AndAlso IsVisible(currentGlassSeries.Q82_Glass_GlazingBead)
          If bCondition Then
            If currentGlassSeries.CFNotSet_IsLooseFrame Then
              currentGlassSeries.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oCurGlass, m_iPriceBookID))
              currentGlassSeries.CFNotSet_IsLooseFrame = False
            End If
            bCondition = currentGlassSeries.CF_IsLooseFrame
          End If
          If bCondition Then
            If currentGlassSeries.CFNotSet_IsVinyl Then
              currentGlassSeries.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurGlass, m_iPriceBookID))
              currentGlassSeries.CFNotSet_IsVinyl = False
            End If
            bCondition = currentGlassSeries.CF_IsVinyl
          End If
        End If
        ' The price is stored on the glass container, and the history row records the unit index,
        ' the glass index and the Glass sub-unit type.
        If bCondition Then
          dPrice = CustomValue("ReturnGlazingBeadPrice", New CustomPricingValueParam(oCurGlass, m_iPriceBookID))
          dPriceBeforeMargin = dPrice
          oCurGlass.SetPriceModValue("Glazing Bead", dPrice)
          AddPricingHistory("Glazing Bead", dPrice, w, s, SubUnitTypes.Glass, -1, "=", 86703, dPriceBeforeMargin, False)
        End If
      Next


      ' Computes loose jambliner OR loose head/sill track. IsLooseHeadSillTrack is evaluated only
      ' when the jambliner test is False; when it is True, OrElse stops before reading the
      ' head/sill value, so an unevaluated value there is never used.
      If currentWinInfo.CFNotSet_IsLooseJambliner Then
        currentWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
        currentWinInfo.CFNotSet_IsLooseJambliner = False
      End If
      If Not currentWinInfo.CF_IsLooseJambliner Then
        If currentWinInfo.CFNotSet_IsLooseHeadSillTrack Then
          currentWinInfo.CF_IsLooseHeadSillTrack = CustomCondition("IsLooseHeadSillTrack", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsLooseHeadSillTrack = False
        End If
      End If
      If currentWinInfo.CF_IsLooseJambliner OrElse currentWinInfo.CF_IsLooseHeadSillTrack Then
        dPrice = CustomValue("ReturnJamblinerOnlyPrice", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        ' This rule replaces the unit's Base Price mod outright instead of adding to it.
        oCurrentUnit.SetPriceModValue("Base Price", dPrice)
        AddPricingHistory("Base Price", dPrice, w, -1, -1, -1, "=", 86704, dPriceBeforeMargin, False)
      End If
      ' Computes (extend answer not "No" AND visible AND loose jambliner) OR (the same tests AND
      ' sash kit). IsLooseJambliner is already cached by the rule above, and IsSashKit may be
      ' cached from the bevel rule in the first pass, so these steps usually read stored values.
      bCondition = currentWinInfo.DV272_ExtendJamblinerAnswer <> "No" AndAlso IsVisible(currentWinInfo.D272_ExtendJambliner)
      If bCondition Then
        If currentWinInfo.CFNotSet_IsLooseJambliner Then
          currentWinInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsLooseJambliner = False
        End If
        bCondition = currentWinInfo.CF_IsLooseJambliner
      End If
      If Not bCondition Then
        bCondition = currentWinInfo.DV272_ExtendJamblinerAnswer <> "No" AndAlso IsVisible(currentWinInfo.D272_ExtendJambliner)
        If bCondition Then
          If currentWinInfo.CFNotSet_IsSashKit Then
            currentWinInfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsSashKit = False
          End If
          bCondition = currentWinInfo.CF_IsSashKit
        End If
      End If
      If bCondition Then
        dPrice = CustomValue("ReturnExtendedJamblinerPrice", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("Extended Jambliner", dPrice)
        AddPricingHistory("Extended Jambliner", dPrice, w, -1, -1, -1, "=", 86705, dPriceBeforeMargin, False)
      End If
      For s = 0 To oCurrentUnit.lSubUnits(SubUnitTypes.Glass).Count - 1
        oCurGlass = oCurrentUnit.lSubUnits(SubUnitTypes.Glass)(s)
        currentGlassSeries = lGlassInfos(w)(s)
        ' This rule has no gate: every glass sub-unit of every unit receives this custom value.
        bCondition = True
        If bCondition Then
          dPrice = CustomValue("TestingOnlyDana", New CustomPricingValueParam(oCurGlass, m_iPriceBookID))
          dPriceBeforeMargin = dPrice
          oCurGlass.SetPriceModValue("Testing Only - Dana", dPrice)
          AddPricingHistory("Testing Only - Dana", dPrice, w, s, SubUnitTypes.Glass, -1, "=", 86706, dPriceBeforeMargin, False)
        End If
      Next

      ' Slab sub-units are paired by position with lSlabInfos(w)(s), in the same way as glass.
      For s = 0 To oCurrentUnit.lSubUnits(SubUnitTypes.eSlab).Count - 1
        oCurSlab = oCurrentUnit.lSubUnits(SubUnitTypes.eSlab)(s)
        currentSingleSlab = lSlabInfos(w)(s)
        ' Chain of five tests that stops at the first False: pricing-lookup answer not "Yes" (an
        ' empty answer passes), not vinyl, exterior door, custom stile-rail door, and then one
        ' more custom condition cached on the slab info. Every condition is evaluated against the
        ' slab container.
        bCondition = Not (currentSingleSlab.QV34_Unit_PricingLookupAnswer = "Yes")
        If bCondition Then
          If currentSingleSlab.CFNotSet_IsVinyl Then
            currentSingleSlab.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oCurSlab, m_iPriceBookID))
            currentSingleSlab.CFNotSet_IsVinyl = False
          End If
          bCondition = Not currentSingleSlab.CF_IsVinyl
        End If
        If bCondition Then
          If currentSingleSlab.CFNotSet_IsExteriorDoor Then
            currentSingleSlab.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oCurSlab, m_iPriceBookID))
            currentSingleSlab.CFNotSet_IsExteriorDoor = False
          End If
          bCondition = currentSingleSlab.CF_IsExteriorDoor
        End If
        If bCondition Then
          If currentSingleSlab.CFNotSet_IsCustomStileRailDoor Then
            currentSingleSlab.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New CustomPricingConditionParam(oCurSlab, m_iPriceBookID))
            currentSingleSlab.CFNotSet_IsCustomStileRailDoor = False
          End If
          bCondition = currentSingleSlab.CF_IsCustomStileRailDoor
        End If
        If bCondition Then
          If currentSingleSlab.CFNotSet_IsRobbi Then
            currentSingleSlab.CF_IsRobbi = CustomCondition("IsDani", New CustomPricingConditionParam(oCurSlab, m_iPriceBookID))
            currentSingleSlab.CFNotSet_IsRobbi = False
          End If
          bCondition = currentSingleSlab.CF_IsRobbi
        End If
        If bCondition Then
          dPrice = CustomValue("ReturnCustomStileRailDoorPrice", New CustomPricingValueParam(oCurSlab, m_iPriceBookID))
          dPriceBeforeMargin = dPrice
          oCurSlab.SetPriceModValue("Testing Only - Dani", dPrice)
          AddPricingHistory("Testing Only - Dani", dPrice, w, s, SubUnitTypes.eSlab, -1, "=", 86707, dPriceBeforeMargin, False)
        End If
      Next

      ' Item Price applies to other items or other shapes. As with the jambliner rule, the shape
      ' condition is evaluated only when the first condition is False.
      If currentWinInfo.CFNotSet_IsOtherMilenixItem Then
        currentWinInfo.CF_IsOtherMilenixItem = CustomCondition("IsOtherMilenixItem", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
        currentWinInfo.CFNotSet_IsOtherMilenixItem = False
      End If
      If Not currentWinInfo.CF_IsOtherMilenixItem Then
        If currentWinInfo.CFNotSet_IsOtherShape Then
          currentWinInfo.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsOtherShape = False
        End If
      End If
      If currentWinInfo.CF_IsOtherMilenixItem OrElse currentWinInfo.CF_IsOtherShape Then
        dPrice = CustomValue("ReturnItemPrice", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("Item Price", dPrice)
        AddPricingHistory("Item Price", dPrice, w, -1, -1, -1, "=", 87124, dPriceBeforeMargin, False)
      End If
      ' The custom-unit price replaces the unit's Custom Unit mod whenever the cached condition
      ' holds.
      If currentWinInfo.CFNotSet_IsCustomUnit Then
        currentWinInfo.CF_IsCustomUnit = CustomCondition("IsCustomUnit", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
        currentWinInfo.CFNotSet_IsCustomUnit = False
      End If
      If currentWinInfo.CF_IsCustomUnit Then
        dPrice = CustomValue("ReturnCustomUnitPrice", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("Custom Unit", dPrice)
        AddPricingHistory("Custom Unit", dPrice, w, -1, -1, -1, "=", 87125, dPriceBeforeMargin, False)
      End If
      ' Part Price is set here before the quantity rule below reads it back, so this block must
      ' stay ahead of that multiplication.
      If currentWinInfo.CFNotSet_IsOtherMilenixPart Then
        currentWinInfo.CF_IsOtherMilenixPart = CustomCondition("IsOtherMilenixPart", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
        currentWinInfo.CFNotSet_IsOtherMilenixPart = False
      End If
      If Not currentWinInfo.CF_IsOtherMilenixPart Then
        If currentWinInfo.CFNotSet_IsSpecialOrderItem Then
          currentWinInfo.CF_IsSpecialOrderItem = CustomCondition("IsSpecialOrderItem", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsSpecialOrderItem = False
        End If
      End If
      If currentWinInfo.CF_IsOtherMilenixPart OrElse currentWinInfo.CF_IsSpecialOrderItem Then
        dPrice = CustomValue("ReturnPartPrice", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        oCurrentUnit.SetPriceModValue("Part Price", dPrice)
        AddPricingHistory("Part Price", dPrice, w, -1, -1, -1, "=", 87126, dPriceBeforeMargin, False)
      End If
      ' Computes (series not 40 AND quantity over 1 AND visible AND other part AND not stand-alone
      ' component parts) OR (series 40 AND quantity over 1 AND visible AND other part AND
      ' multiply-manual-price condition). A quantity of exactly 1 fails both branches and leaves
      ' Part Price unscaled.
      bCondition = currentWinInfo.iSeriesID <> 40 AndAlso currentWinInfo.QV274_Part_QuantityFloatValue > 1 AndAlso IsVisible(currentWinInfo.Q274_Part_QuantityFreeNumeric)
      If bCondition Then
        If currentWinInfo.CFNotSet_IsOtherMilenixPart Then
          currentWinInfo.CF_IsOtherMilenixPart = CustomCondition("IsOtherMilenixPart", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsOtherMilenixPart = False
        End If
        bCondition = currentWinInfo.CF_IsOtherMilenixPart
      End If
      If bCondition Then
        If currentWinInfo.CFNotSet_IsStandAloneComponentParts Then
          currentWinInfo.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsStandAloneComponentParts = False
        End If
        bCondition = Not currentWinInfo.CF_IsStandAloneComponentParts
      End If
      If Not bCondition Then
        bCondition = currentWinInfo.iSeriesID = 40 AndAlso currentWinInfo.QV274_Part_QuantityFloatValue > 1 AndAlso IsVisible(currentWinInfo.Q274_Part_QuantityFreeNumeric)
        If bCondition Then
          If currentWinInfo.CFNotSet_IsOtherMilenixPart Then
            currentWinInfo.CF_IsOtherMilenixPart = CustomCondition("IsOtherMilenixPart", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsOtherMilenixPart = False
          End If
          bCondition = currentWinInfo.CF_IsOtherMilenixPart
        End If
        If bCondition Then
          If currentWinInfo.CFNotSet_MultiplyManualPriceByQuantity Then
            currentWinInfo.CF_MultiplyManualPriceByQuantity = CustomCondition("MultiplyManualPriceByQuantity", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
            currentWinInfo.CFNotSet_MultiplyManualPriceByQuantity = False
          End If
          bCondition = currentWinInfo.CF_MultiplyManualPriceByQuantity
        End If
      End If
      If bCondition Then
        dPrice = CustomValue("ReturnOtherPartQuantity", New CustomPricingValueParam(oCurrentUnit, m_iPriceBookID))
        dPriceBeforeMargin = dPrice
        ' Scales the existing Part Price by the returned quantity, so a quantity of 3 and a Part
        ' Price of 12.5 store 37.5. dPriceBeforeMargin keeps the multiplier and the history
        ' operation is "x". Both branches require the other-part condition, which also satisfies
        ' the Part Price rule above, so Part Price was already written earlier in this same
        ' iteration.
        dPrice = dPrice * oCurrentUnit.GetPriceModValue("Part Price")
        oCurrentUnit.SetPriceModValue("Part Price", dPrice)
        AddPricingHistory("Part Price", dPrice, w, -1, -1, -1, "x", 87127, dPriceBeforeMargin, False)
      End If
      ' Computes (series 28 AND no multi-point lock AND visible AND not all-stat AND awning) OR
      ' the same tests with series 29. The two branches differ only in the series ID they accept.
      bCondition = currentWinInfo.iSeriesID = 28 AndAlso currentWinInfo.QV129_HardwareAccessories_AwningMultiPointHardwareAnswer = "No Multi-Point Lock" AndAlso IsVisible(currentWinInfo.Q129_HardwareAccessories_AwningMultiPointHardware)
      If bCondition Then
        If currentWinInfo.CFNotSet_IsAllStat Then
          currentWinInfo.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsAllStat = False
        End If
        bCondition = Not currentWinInfo.CF_IsAllStat
      End If
      If bCondition Then
        If currentWinInfo.CFNotSet_IsAwning Then
          currentWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsAwning = False
        End If
        bCondition = currentWinInfo.CF_IsAwning
      End If
      If Not bCondition Then
        bCondition = currentWinInfo.iSeriesID = 29 AndAlso currentWinInfo.QV129_HardwareAccessories_AwningMultiPointHardwareAnswer = "No Multi-Point Lock" AndAlso IsVisible(currentWinInfo.Q129_HardwareAccessories_AwningMultiPointHardware)
        If bCondition Then
          If currentWinInfo.CFNotSet_IsAllStat Then
            currentWinInfo.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsAllStat = False
          End If
          bCondition = Not currentWinInfo.CF_IsAllStat
        End If
        If bCondition Then
          If currentWinInfo.CFNotSet_IsAwning Then
            currentWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsAwning = False
          End If
          bCondition = currentWinInfo.CF_IsAwning
        End If
      End If
      If bCondition Then
        sPriceCode = currentWinInfo.QV107_HardwareAccessories_HardwareColorAnswer
        sColor = String.Empty
        sQuestion = "Hardware - CS-AW (106) Awn-MPT Color 2017"
        ' The lookup is keyed by the unit's hardware color answer, with "0" and an empty color as
        ' the other keys.
        dPrice = DataAccess.LookupPricingAttr(sQuestion, "0", sPriceCode, sColor, m_iPriceBookID)
        dPriceBeforeMargin = dPrice
        ' Adds the looked-up amount to what Hardware Color already holds instead of replacing it,
        ' and logs the operation as "+". For example, 20 already stored plus a lookup of 15 stores
        ' 35, while dPriceBeforeMargin keeps 15.
        dPrice = dPrice + oCurrentUnit.GetPriceModValue("Hardware Color")
        oCurrentUnit.SetPriceModValue("Hardware Color", dPrice)
        AddPricingHistory("Hardware Color", dPrice, w, -1, -1, -1, "+", 86709, dPriceBeforeMargin, False)
      End If
      ' The two branches reduce to multi-slide AND (run collection pricing OR corner section).
      ' When multi-slide is False, the corner branch re-reads the same cached False.
      ' IsCornerSection is still evaluated for every unit where the first branch fails.
      If currentWinInfo.CFNotSet_IsMultiSlide Then
        currentWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
        currentWinInfo.CFNotSet_IsMultiSlide = False
      End If
      bCondition = currentWinInfo.CF_IsMultiSlide
      If bCondition Then
        If currentWinInfo.CFNotSet_RunCollectionPricing Then
          currentWinInfo.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_RunCollectionPricing = False
        End If
        bCondition = currentWinInfo.CF_RunCollectionPricing
      End If
      If Not bCondition Then
        If currentWinInfo.CFNotSet_IsCornerSection Then
          currentWinInfo.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsCornerSection = False
        End If
        bCondition = currentWinInfo.CF_IsCornerSection
        If bCondition Then
          If currentWinInfo.CFNotSet_IsMultiSlide Then
            currentWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsMultiSlide = False
          End If
          bCondition = currentWinInfo.CF_IsMultiSlide
        End If
      End If
      If bCondition Then
        ' Hands the unit's context to a separate routine, including the window set found by the
        ' search at the top of this pass and the unit index.
        Call GeneratePriceMods_PB8_R86551(oWrap, wrapProps, currentWindowSet, currentWinInfo, currentGrilleAppInfo, oCurrentUnit, w)
      End If
      ' Applies the same multi-slide test to each slab, with conditions evaluated against the slab
      ' container and cached on the slab info. Qualifying slabs go to a slab-level routine that
      ' also receives the slab and its index.
      For sIndex = 0 To oCurrentUnit.lSubUnits(SubUnitTypes.eSlab).Count - 1
        oCurSlab = oCurrentUnit.lSubUnits(SubUnitTypes.eSlab)(sIndex)
        currentSingleSlab = lSlabInfos(w)(sIndex)
        If currentSingleSlab.CFNotSet_IsMultiSlide Then
          currentSingleSlab.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oCurSlab, m_iPriceBookID))
          currentSingleSlab.CFNotSet_IsMultiSlide = False
        End If
        bCondition = currentSingleSlab.CF_IsMultiSlide
        If bCondition Then
          If currentSingleSlab.CFNotSet_RunCollectionPricing Then
            currentSingleSlab.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", New CustomPricingConditionParam(oCurSlab, m_iPriceBookID))
            currentSingleSlab.CFNotSet_RunCollectionPricing = False
          End If
          bCondition = currentSingleSlab.CF_RunCollectionPricing
        End If
        If Not bCondition Then
          If currentSingleSlab.CFNotSet_IsCornerSection Then
            currentSingleSlab.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(oCurSlab, m_iPriceBookID))
            currentSingleSlab.CFNotSet_IsCornerSection = False
          End If
          bCondition = currentSingleSlab.CF_IsCornerSection
          If bCondition Then
            If currentSingleSlab.CFNotSet_IsMultiSlide Then
              currentSingleSlab.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oCurSlab, m_iPriceBookID))
              currentSingleSlab.CFNotSet_IsMultiSlide = False
            End If
            bCondition = currentSingleSlab.CF_IsMultiSlide
          End If
        End If
        If bCondition Then
          Call GeneratePriceMods_PB8_R86552(oWrap, wrapProps, currentWindowSet, currentWinInfo, currentGrilleAppInfo, oCurrentUnit, w, oCurSlab, currentSingleSlab, sIndex)
        End If
      Next
    Next

    currentWinInfo = lWinInfos(0)
    currentGrilleAppInfo = lGaInfos(0)
    currentWindowSet = lWsInfos(0)

    ' Wrap-level collection test: the first unit's series ID must be 39, the wrap-level
    ' multi-slide condition False, and run collection pricing True. The last two are evaluated
    ' against the shared container.
    bCondition = currentWinInfo.iSeriesID = 39
    If bCondition Then
      If wrapProps.CFNotSet_IsMultiSlide Then
        wrapProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
        wrapProps.CFNotSet_IsMultiSlide = False
      End If
      bCondition = Not wrapProps.CF_IsMultiSlide
    End If
    If bCondition Then
      If wrapProps.CFNotSet_RunCollectionPricing Then
        wrapProps.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
        wrapProps.CFNotSet_RunCollectionPricing = False
      End If
      bCondition = wrapProps.CF_RunCollectionPricing
    End If
    If bCondition Then
      ' The wrap-level routine receives the first unit's info and grille info, and the set from
      ' lWsInfos(0), as reset above.
      Call GeneratePriceMods_PB8_R86553(oWrap, wrapProps, currentWindowSet, currentWinInfo, currentGrilleAppInfo)
    End If
    ' Final per-unit pass applies the series-39, non-multi-slide collection test to each unit.
    ' Multi-slide units are excluded here; when they qualify, they are handled by the earlier unit
    ' routine instead.
    For c = 0 To iWindowCount - 1
      oCurrentUnit = Me.m_lUnitPriceMods(c)
      currentWinInfo = lWinInfos(c)
      currentGrilleAppInfo = lGaInfos(c)
      For mIndex = 0 To iWindowsetCount - 1
        If lWsInfos(mIndex).windowSet.Windows.Contains(currentWinInfo.oWindow) Then
          currentWindowSet = lWsInfos(mIndex)
          Exit For
        End If
      Next
      bCondition = currentWinInfo.iSeriesID = 39
      If bCondition Then
        If currentWinInfo.CFNotSet_IsMultiSlide Then
          currentWinInfo.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_IsMultiSlide = False
        End If
        bCondition = Not currentWinInfo.CF_IsMultiSlide
      End If
      If bCondition Then
        If currentWinInfo.CFNotSet_RunCollectionPricing Then
          currentWinInfo.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", New CustomPricingConditionParam(oCurrentUnit, m_iPriceBookID))
          currentWinInfo.CFNotSet_RunCollectionPricing = False
        End If
        bCondition = currentWinInfo.CF_RunCollectionPricing
      End If
      If bCondition Then
        Call GeneratePriceMods_PB8_R86554(oWrap, wrapProps, currentWindowSet, currentWinInfo, currentGrilleAppInfo, oCurrentUnit, c)
      End If
    Next

  End Sub

End Class
