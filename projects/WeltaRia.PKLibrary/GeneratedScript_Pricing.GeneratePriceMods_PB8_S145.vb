' Computes a batch of price modifiers for a wrapped product. Wrap-level charges go into the shared
' m_CommonPriceMods container: casing, back band, sill, sill nosing, interior accessory,
' installation, J-channel prep and loose mull covers. Frame-extension charges and sash-only Base
' Price adjustments go into each unit's own container in m_lUnitPriceMods. Each charge is gated by
' a questionnaire answer plus IsVisible, by CustomCondition results, or both, and gets its value
' from CustomValue or DataAccess.LookupPricingAttr. Every change is written with SetPriceModValue
' and logged through AddPricingHistory with the operator applied and the raw factor. Steps run in
' a fixed order, so later Base Price adjustments act on the values that earlier ones left.
Partial Public Class GeneratedScript_Pricing
  Inherits NonCS_Pricing

#Region " Generated Code "

  ''' <summary>
  ''' Runs straight through with no early exit: wrap-level blocks first, then a per-unit frame
  ''' extension loop, two more wrap-level blocks, then a per-unit loop of sash-only adjustments.
  ''' lWinInfos, lGaInfos and m_lUnitPriceMods must each hold at least iWindowCount entries, and
  ''' lWsInfos at least iWindowsetCount.
  ''' </summary>
  <WeltaRia.JitInPKCaching()> _
  Private Sub GeneratePriceMods_PB8_S145(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    ' build place holders
    Dim fValue As Single
    ' fCustomValue holds the result written to the container, while fValue keeps the raw factor
    ' the step applied. Both go to AddPricingHistory, so the log shows the new value and the
    ' operand that produced it.
    Dim fCustomValue As Single
    Dim sQuestion As String
    Dim sLookup As String
    Dim sDefault As String
    ' bCondition is rebuilt for each gated step as a chain of tests. Each later test runs only
    ' while the chain is still true.
    Dim bCondition As Boolean
    ' Within the loops, PMC is the current unit's price modifier container. The wrap-level steps
    ' use m_CommonPriceMods directly instead.
    Dim PMC As NonCS_Pricing.PriceModContainer
    Dim riWin As WindowInfo_PB8
    Dim rgaWin As GrilleAppInfo_PB8
    ' riWS starts as Nothing but is given a window set before any per-unit step runs.
    Dim riWS As WindowSetInfo_PB8 = Nothing

    ' Reading element 0 throws IndexOutOfRangeException when any of these arrays is empty, even if
    ' only wrap-level charges would apply.
    riWin = lWinInfos(0)
    rgaWin = lGaInfos(0)
    riWS = lWsInfos(0)

    ' Calculate Custom Exterior Casing Add-On
    If wrapProps.QV244_CasingJambsTrim_ExteriorCasingAccessoriesAnswer = "Custom Casing" AndAlso IsVisible(wrapProps.Q244_CasingJambsTrim_ExteriorCasingAccessories) Then

      ' P1 = CustomExteriorCasingAddon
      fCustomValue = CustomValue("ReturnCustomExteriorCasingAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
      ' The factor and the result are equal here because this step replaces the modifier rather
      ' than combining with it. The history gets "=" and -1 indices, which mark a wrap-level entry
      ' rather than one tied to a unit.
      fValue = fCustomValue
      m_CommonPriceMods.SetPriceModValue("Custom Exterior Casing-Accessory", fCustomValue)
      AddPricingHistory("Custom Exterior Casing-Accessory", fCustomValue, -1, -1, -1, -1, "=", 87038, fValue, False)

    End If

    ' Calculate Custom Back Band Add-On
    If wrapProps.QV250_CasingJambsTrim_BackBandAnswer = "Custom Back Band" AndAlso IsVisible(wrapProps.Q250_CasingJambsTrim_BackBand) Then

      ' P1 = P1 + CustomBackBandAddon
      fCustomValue = CustomValue("ReturnCustomBackBandAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
      fValue = fCustomValue
      ' Adds the back band amount onto the value stored under the casing modifier name, so the
      ' casing block above must run first. For example, casing 40 and back band 15 store 55,
      ' logged as "+" with factor 15. If the casing block did not fire, the sum starts from
      ' whatever the container already holds under that name.
      fCustomValue = fCustomValue + m_CommonPriceMods.GetPriceModValue("Custom Exterior Casing-Accessory")
      m_CommonPriceMods.SetPriceModValue("Custom Exterior Casing-Accessory", fCustomValue)
      AddPricingHistory("Custom Exterior Casing-Accessory", fCustomValue, -1, -1, -1, -1, "+", 87039, fValue, False)

    End If

    ' Calculate Custom Sill Add-On
    If wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "Custom Species Wood Sill" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill) Then

      ' P1 = CustomSillAddon
      fCustomValue = CustomValue("ReturnCustomSillAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
      fValue = fCustomValue
      ' Stored under its own name with "=", so it replaces any value the container held for
      ' "Custom Species Wood Sill".
      m_CommonPriceMods.SetPriceModValue("Custom Species Wood Sill", fCustomValue)
      AddPricingHistory("Custom Species Wood Sill", fCustomValue, -1, -1, -1, -1, "=", 87040, fValue, False)

    End If

    ' Calculate Custom Sill Nosing Add-On
    If wrapProps.QV251_CasingJambsTrim_SillNosingAnswer = "Custom Sill Nosing" AndAlso IsVisible(wrapProps.Q251_CasingJambsTrim_SillNosing) Then

      ' P1 = CustomSillNosingAddon
      fCustomValue = CustomValue("ReturnCustomSillNosingAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
      fValue = fCustomValue
      m_CommonPriceMods.SetPriceModValue("Custom Sill Nosing", fCustomValue)
      AddPricingHistory("Custom Sill Nosing", fCustomValue, -1, -1, -1, -1, "=", 87041, fValue, False)

    End If

    ' Calculate Custom Interior Accessory Add-On
    If wrapProps.QV252_CasingJambsTrim_InteriorCasingAccessoriesAnswer = "Custom" AndAlso IsVisible(wrapProps.Q252_CasingJambsTrim_InteriorCasingAccessories) Then

      ' P1 = CustomInteriorAccessoryAddon
      fCustomValue = CustomValue("ReturnCustomInteriorCasingAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
      ' The CustomValue call name here differs from the modifier name it is stored under, so
      ' search for both when tracing this charge.
      fValue = fCustomValue
      m_CommonPriceMods.SetPriceModValue("Custom Interior Accessory", fCustomValue)
      AddPricingHistory("Custom Interior Accessory", fCustomValue, -1, -1, -1, -1, "=", 87042, fValue, False)

    End If

    ' Calculate Installation Method Price
    If wrapProps.QV253_CasingJambsTrim_InstallationMethodAnswer = "Through Frame" AndAlso IsVisible(wrapProps.Q253_CasingJambsTrim_InstallationMethod) Then

      ' P0 = InstallationMethodPrice
      fCustomValue = CustomValue("ReturnInstallationMethodPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
      ' Only the "Through Frame" answer produces a charge. Any other answer leaves the
      ' "Installation Method" modifier as it was.
      fValue = fCustomValue
      m_CommonPriceMods.SetPriceModValue("Installation Method", fCustomValue)
      AddPricingHistory("Installation Method", fCustomValue, -1, -1, -1, -1, "=", 87043, fValue, False)

    End If

    ' Calculate Frame Extension for each unit
    For iWindow As Integer = 0 To iWindowCount - 1

      ' Pairs by position: unit i in lWinInfos goes with entry i in m_lUnitPriceMods and lGaInfos.
      ' CType to List(Of PriceModContainer) throws InvalidCastException if the field holds some
      ' other type.
      PMC = CType(m_lUnitPriceMods, List(Of NonCS_Pricing.PriceModContainer))(iWindow)
      riWin = lWinInfos(iWindow)
      rgaWin = lGaInfos(iWindow)
      For iWS As Integer = 0 To iWindowsetCount - 1
        ' Takes the first window set whose Windows list contains this unit's window, with
        ' ArrayList.Contains comparing through Equals. If none matches, riWS keeps the set found
        ' for the previous unit, or lWsInfos(0) for the first unit.
        If CType(lWsInfos(iWS).windowSet.Windows, System.Collections.ArrayList).Contains(riWin.oWindow) Then
          riWS = lWsInfos(iWS)
          Exit For
        End If
      Next

      ' Frame extension needs an answer other than "None", a visible question and a true Is4500
      ' condition. Any answer other than "None" passes the first test, including an empty string.
      bCondition = wrapProps.QV254_CasingJambsTrim_FrameExtensionAnswer <> "None" AndAlso IsVisible(wrapProps.Q254_CasingJambsTrim_FrameExtension)
      If bCondition Then
        ' Each CustomCondition result is cached on riWin: CF_ holds the value and CFNotSet_ turns
        ' False after the first call. Later tests for this unit in this method then reuse it
        ' without calling CustomCondition again.
        If riWin.CFNotSet_Is4500 Then
          riWin.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_Is4500 = False
        End If
        bCondition = riWin.CF_Is4500
      End If
      If bCondition Then

        ' P0 = FrameExtensionPrice
        fCustomValue = CustomValue("ReturnFrameExtensionPrice", New CustomPricingValueParam(PMC, m_iPriceBookID))
        fValue = fCustomValue
        PMC.SetPriceModValue("Frame Extension", fCustomValue)
        ' iWindow is passed as the unit index, so the history entry is tied to this unit rather
        ' than to the whole wrap.
        AddPricingHistory("Frame Extension", fCustomValue, iWindow, -1, -1, -1, "=", 87044, fValue, False)

      End If
    Next iWindow

    ' Restores the first-unit context after the loop, matching the state the earlier wrap-level
    ' steps ran under.
    riWin = lWinInfos(0)
    rgaWin = lGaInfos(0)
    riWS = lWsInfos(0)

    ' Calculate J-Channel Prep
    bCondition = wrapProps.QV255_CasingJambsTrim_PrepBrickmouldforJchannelAnswer = "Yes" AndAlso IsVisible(wrapProps.Q255_CasingJambsTrim_PrepBrickmouldforJchannel)
    If bCondition Then
      ' IsLatitude is cached on wrapProps with the same CF_/CFNotSet_ pattern, and is evaluated
      ' against the common container rather than a unit's.
      If wrapProps.CFNotSet_IsLatitude Then
        wrapProps.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
        wrapProps.CFNotSet_IsLatitude = False
      End If
      bCondition = wrapProps.CF_IsLatitude
    End If
    If bCondition Then

      ' P2 = Vinyl J-channel Prep
      sQuestion = wrapProps.QV255_CasingJambsTrim_PrepBrickmouldforJchannelAnswer
      sDefault = String.Empty
      sLookup = "Vinyl J-channel Prep"
      ' Looks up the "Vinyl J-channel Prep" table keyed by the question's answer, with an empty
      ' default.
      fCustomValue = DataAccess.LookupPricingAttr(sLookup, "0", sQuestion, sDefault, m_iPriceBookID)
      fValue = fCustomValue
      m_CommonPriceMods.SetPriceModValue("J-channel Prep", fCustomValue)

      AddPricingHistory("J-channel Prep", fCustomValue, -1, -1, -1, -1, "=", 87045, fValue, False)

    End If

    ' Calculate Mull Covers Loose
    If wrapProps.QV256_CasingJambsTrim_ShipFactoryMulledMullCoversLooseAnswer <> "No" AndAlso IsVisible(wrapProps.Q256_CasingJambsTrim_ShipFactoryMulledMullCoversLoose) Then

      ' P0 = MullCoversLoosePrice
      fCustomValue = CustomValue("ReturnMullCoversLoosePrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
      fValue = fCustomValue
      m_CommonPriceMods.SetPriceModValue("Mull Covers Loose", fCustomValue)

      AddPricingHistory("Mull Covers Loose", fCustomValue, -1, -1, -1, -1, "=", 87046, fValue, False)

    End If

    ' Calculate vinyl Sash Only Divider Lookups for each unit
    For iWindow As Integer = 0 To iWindowCount - 1

      ' Uses the same position pairing and window-set search as the frame extension loop. riWS
      ' again carries over from the previous unit when no set matches.
      PMC = CType(m_lUnitPriceMods, List(Of NonCS_Pricing.PriceModContainer))(iWindow)
      riWin = lWinInfos(iWindow)
      rgaWin = lGaInfos(iWindow)
      For iWS As Integer = 0 To iWindowsetCount - 1
        If CType(lWsInfos(iWS).windowSet.Windows, System.Collections.ArrayList).Contains(riWin.oWindow) Then
          riWS = lWsInfos(iWS)
          Exit For
        End If
      Next

      ' Casement / awning sash only
      If riWin.CFNotSet_IsCasementProduct Then
        ' Casement/awning sash-only requires IsCasementProduct, then not IsForgent, then
        ' IsLooseSash, then IsVinyl. A failure at any step skips the rest of the chain.
        riWin.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(PMC, m_iPriceBookID))
        riWin.CFNotSet_IsCasementProduct = False
      End If
      bCondition = riWin.CF_IsCasementProduct
      If bCondition Then
        If riWin.CFNotSet_IsForgent Then
          riWin.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsForgent = False
        End If
        bCondition = Not riWin.CF_IsForgent
      End If
      If bCondition Then
        If riWin.CFNotSet_IsLooseSash Then
          riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsLooseSash = False
        End If
        bCondition = riWin.CF_IsLooseSash
      End If
      If bCondition Then
        If riWin.CFNotSet_IsVinyl Then
          riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsVinyl = False
        End If
        bCondition = riWin.CF_IsVinyl
      End If
      If bCondition Then
        ' BP0 = BP0 / SOD[VINYL]CSAW
        sQuestion = riWin.QV16_Unit_PricingLookupAnswer
        sDefault = String.Empty
        sLookup = "Sash Only Divider - Vinyl CS\AW"
        ' The divisor is keyed by the unit's QV16 pricing-lookup answer.
        fCustomValue = DataAccess.LookupPricingAttr(sLookup, "0", sQuestion, sDefault, m_iPriceBookID)
        fValue = fCustomValue
        ' Divides Base Price by the looked-up divisor, then rounds to one decimal to the nearest
        ' value: 250 / 3 = 83.333 becomes 83.3. With a divisor of 0, Single division yields
        ' infinity, or NaN when Base Price is also 0.
        fCustomValue = PMC.GetPriceModValue("Base Price") / fCustomValue
        fCustomValue = Round(fCustomValue, 1, RoundingDirections.Nearest)
        PMC.SetPriceModValue("Base Price", fCustomValue)

        AddPricingHistory("Base Price", fCustomValue, iWindow, -1, -1, -1, "/", 87048, fValue, False)
      End If

      ' Exterior door or sliding door sash only
      If riWin.CFNotSet_Is4500 Then
        ' Exterior-door sash-only first tries the chain: not Is4500, IsExteriorDoor, IsLooseSash,
        ' IsVinyl.
        riWin.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(PMC, m_iPriceBookID))
        riWin.CFNotSet_Is4500 = False
      End If
      bCondition = Not riWin.CF_Is4500
      If bCondition Then
        If riWin.CFNotSet_IsExteriorDoor Then
          riWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsExteriorDoor = False
        End If
        bCondition = riWin.CF_IsExteriorDoor
      End If
      If bCondition Then
        If riWin.CFNotSet_IsLooseSash Then
          riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsLooseSash = False
        End If
        bCondition = riWin.CF_IsLooseSash
      End If
      If bCondition Then
        If riWin.CFNotSet_IsVinyl Then
          riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsVinyl = False
        End If
        bCondition = riWin.CF_IsVinyl
      End If
      ' The alternative chain (not Is4500, IsLooseSash, IsSlidingDoor, IsVinyl) is tried only when
      ' the first chain failed. bCondition therefore ends as the OR of the two chains, and cached
      ' flags keep repeated tests from calling CustomCondition again.
      If Not bCondition Then
        If riWin.CFNotSet_Is4500 Then
          riWin.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_Is4500 = False
        End If
        bCondition = Not riWin.CF_Is4500
        If bCondition Then
          If riWin.CFNotSet_IsLooseSash Then
            riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsLooseSash = False
          End If
          bCondition = riWin.CF_IsLooseSash
        End If
        If bCondition Then
          If riWin.CFNotSet_IsSlidingDoor Then
            riWin.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsSlidingDoor = False
          End If
          bCondition = riWin.CF_IsSlidingDoor
        End If
        If bCondition Then
          If riWin.CFNotSet_IsVinyl Then
            riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsVinyl = False
          End If
          bCondition = riWin.CF_IsVinyl
        End If
      End If
      If bCondition Then
        ' BP0 = SOD[VINYL]HP\SP * BP0
        sQuestion = riWin.QV20_Unit_HingingAnswer
        sDefault = String.Empty
        sLookup = "Sash Only Divider - Vinyl HP\SP"
        fCustomValue = DataAccess.LookupPricingAttr(sLookup, "0", sQuestion, sDefault, m_iPriceBookID)
        fValue = fCustomValue
        ' Multiplies Base Price without rounding: a factor of 1.5 on 200 stores 300.
        fCustomValue = fCustomValue * PMC.GetPriceModValue("Base Price")
        PMC.SetPriceModValue("Base Price", fCustomValue)

        AddPricingHistory("Base Price", fCustomValue, iWindow, -1, -1, -1, "x", 87049, fValue, False)
      End If

      ' Number of panels for exterior door or sliding door sash only
      If riWin.CFNotSet_IsExteriorDoor Then
        ' The panel-count step passes on either of two chains. The first is IsExteriorDoor, not
        ' IsForgent, IsLooseSash, IsSUAll, IsVinyl. The alternative, tried only if the first
        ' fails, is not IsForgent, IsLooseSash, IsSlidingDoor, IsSUAll, IsVinyl.
        riWin.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
        riWin.CFNotSet_IsExteriorDoor = False
      End If
      bCondition = riWin.CF_IsExteriorDoor
      If bCondition Then
        If riWin.CFNotSet_IsForgent Then
          riWin.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsForgent = False
        End If
        bCondition = Not riWin.CF_IsForgent
      End If
      If bCondition Then
        If riWin.CFNotSet_IsLooseSash Then
          riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsLooseSash = False
        End If
        bCondition = riWin.CF_IsLooseSash
      End If
      If bCondition Then
        If riWin.CFNotSet_IsSUAll Then
          riWin.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsSUAll = False
        End If
        bCondition = riWin.CF_IsSUAll
      End If
      If bCondition Then
        If riWin.CFNotSet_IsVinyl Then
          riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsVinyl = False
        End If
        bCondition = riWin.CF_IsVinyl
      End If
      If Not bCondition Then
        If riWin.CFNotSet_IsForgent Then
          riWin.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsForgent = False
        End If
        bCondition = Not riWin.CF_IsForgent
        If bCondition Then
          If riWin.CFNotSet_IsLooseSash Then
            riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsLooseSash = False
          End If
          bCondition = riWin.CF_IsLooseSash
        End If
        If bCondition Then
          If riWin.CFNotSet_IsSlidingDoor Then
            riWin.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsSlidingDoor = False
          End If
          bCondition = riWin.CF_IsSlidingDoor
        End If
        If bCondition Then
          If riWin.CFNotSet_IsSUAll Then
            riWin.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsSUAll = False
          End If
          bCondition = riWin.CF_IsSUAll
        End If
        If bCondition Then
          If riWin.CFNotSet_IsVinyl Then
            riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsVinyl = False
          End If
          bCondition = riWin.CF_IsVinyl
        End If
      End If
      If bCondition Then
        ' BP0 = NumberPanels * BP0
        fCustomValue = CustomValue("ReturnNumberPanels", New CustomPricingValueParam(PMC, m_iPriceBookID))
        fValue = fCustomValue
        ' Runs after the HP\SP multiplier, so the two factors compound on a unit meeting both
        ' conditions. For example, base 200 times 1.5 gives 300, then 2 panels gives 600.
        fCustomValue = fCustomValue * PMC.GetPriceModValue("Base Price")
        PMC.SetPriceModValue("Base Price", fCustomValue)

        AddPricingHistory("Base Price", fCustomValue, iWindow, -1, -1, -1, "x", 87050, fValue, False)
      End If

      ' Double hung, double slider or triple slider sash only
      If riWin.CFNotSet_IsDoubleHung Then
        ' Three alternative chains lead to the same divider. The first is IsDoubleHung, not
        ' IsForgent, IsLooseSash, IsVinyl; the others use IsDoubleSlider and then IsTripleSlider
        ' in place of IsDoubleHung.
        riWin.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(PMC, m_iPriceBookID))
        riWin.CFNotSet_IsDoubleHung = False
      End If
      bCondition = riWin.CF_IsDoubleHung
      If bCondition Then
        If riWin.CFNotSet_IsForgent Then
          riWin.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsForgent = False
        End If
        bCondition = Not riWin.CF_IsForgent
      End If
      If bCondition Then
        If riWin.CFNotSet_IsLooseSash Then
          riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsLooseSash = False
        End If
        bCondition = riWin.CF_IsLooseSash
      End If
      If bCondition Then
        If riWin.CFNotSet_IsVinyl Then
          riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsVinyl = False
        End If
        bCondition = riWin.CF_IsVinyl
      End If
      ' Each "If Not bCondition" block tries the next alternative only when every earlier one
      ' failed. Once one passes, bCondition stays True through the remaining checks.
      If Not bCondition Then
        If riWin.CFNotSet_IsDoubleSlider Then
          riWin.CF_IsDoubleSlider = CustomCondition("IsDoubleSlider", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsDoubleSlider = False
        End If
        bCondition = riWin.CF_IsDoubleSlider
        If bCondition Then
          If riWin.CFNotSet_IsForgent Then
            riWin.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsForgent = False
          End If
          bCondition = Not riWin.CF_IsForgent
        End If
        If bCondition Then
          If riWin.CFNotSet_IsLooseSash Then
            riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsLooseSash = False
          End If
          bCondition = riWin.CF_IsLooseSash
        End If
        If bCondition Then
          If riWin.CFNotSet_IsVinyl Then
            riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsVinyl = False
          End If
          bCondition = riWin.CF_IsVinyl
        End If
      End If
      If Not bCondition Then
        If riWin.CFNotSet_IsForgent Then
          riWin.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsForgent = False
        End If
        bCondition = Not riWin.CF_IsForgent
        If bCondition Then
          If riWin.CFNotSet_IsLooseSash Then
            riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsLooseSash = False
          End If
          bCondition = riWin.CF_IsLooseSash
        End If
        If bCondition Then
          If riWin.CFNotSet_IsTripleSlider Then
            riWin.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsTripleSlider = False
          End If
          bCondition = riWin.CF_IsTripleSlider
        End If
        If bCondition Then
          If riWin.CFNotSet_IsVinyl Then
            riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsVinyl = False
          End If
          bCondition = riWin.CF_IsVinyl
        End If
      End If
      If bCondition Then
        ' BP0 = BP0 / SOD[VINYL]DH\SL\TPL
        sQuestion = riWin.QV16_Unit_PricingLookupAnswer
        sDefault = String.Empty
        sLookup = "Sash Only Divider - Vinyl DH\SL\TPL"
        fCustomValue = DataAccess.LookupPricingAttr(sLookup, "0", sQuestion, sDefault, m_iPriceBookID)
        fValue = fCustomValue
        ' Divides and rounds to one decimal, like the casement step. Base 99 with divisor 4 gives
        ' 24.75, which rounds to the nearest tenth.
        fCustomValue = PMC.GetPriceModValue("Base Price") / fCustomValue
        fCustomValue = Round(fCustomValue, 1, RoundingDirections.Nearest)
        PMC.SetPriceModValue("Base Price", fCustomValue)

        AddPricingHistory("Base Price", fCustomValue, iWindow, -1, -1, -1, "/", 87051, fValue, False)
      End If

      ' Single hung sash only
      If riWin.CFNotSet_IsLooseSash Then
        ' Single hung sash-only requires IsLooseSash, IsSingleHung and IsVinyl, with no IsForgent
        ' test.
        riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
        riWin.CFNotSet_IsLooseSash = False
      End If
      bCondition = riWin.CF_IsLooseSash
      If bCondition Then
        If riWin.CFNotSet_IsSingleHung Then
          riWin.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsSingleHung = False
        End If
        bCondition = riWin.CF_IsSingleHung
      End If
      If bCondition Then
        If riWin.CFNotSet_IsVinyl Then
          riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsVinyl = False
        End If
        bCondition = riWin.CF_IsVinyl
      End If
      If bCondition Then
        ' BP0 = BP0 / SOD[VINYL]SH
        sQuestion = riWin.QV16_Unit_PricingLookupAnswer
        sDefault = String.Empty
        sLookup = "Sash Only Divider - Vinyl SH"
        fCustomValue = DataAccess.LookupPricingAttr(sLookup, "0", sQuestion, sDefault, m_iPriceBookID)
        fValue = fCustomValue
        fCustomValue = PMC.GetPriceModValue("Base Price") / fCustomValue
        fCustomValue = Round(fCustomValue, 1, RoundingDirections.Nearest)
        PMC.SetPriceModValue("Base Price", fCustomValue)

        AddPricingHistory("Base Price", fCustomValue, iWindow, -1, -1, -1, "/", 87052, fValue, False)
      End If

      ' Basement sash only
      If riWin.CFNotSet_IsBasement Then
        ' Requires IsBasement, IsLooseSash and IsVinyl, and divides by the same CS\AW table as the
        ' casement step. The two blocks are independent, so each one whose chain holds divides
        ' Base Price in turn.
        riWin.CF_IsBasement = CustomCondition("IsBasement", New CustomPricingConditionParam(PMC, m_iPriceBookID))
        riWin.CFNotSet_IsBasement = False
      End If
      bCondition = riWin.CF_IsBasement
      If bCondition Then
        If riWin.CFNotSet_IsLooseSash Then
          riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsLooseSash = False
        End If
        bCondition = riWin.CF_IsLooseSash
      End If
      If bCondition Then
        If riWin.CFNotSet_IsVinyl Then
          riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsVinyl = False
        End If
        bCondition = riWin.CF_IsVinyl
      End If
      If bCondition Then
        ' BP0 = BP0 / SOD[VINYL]CSAW
        sQuestion = riWin.QV16_Unit_PricingLookupAnswer
        sDefault = String.Empty
        sLookup = "Sash Only Divider - Vinyl CS\AW"
        fCustomValue = DataAccess.LookupPricingAttr(sLookup, "0", sQuestion, sDefault, m_iPriceBookID)
        fValue = fCustomValue
        fCustomValue = PMC.GetPriceModValue("Base Price") / fCustomValue
        fCustomValue = Round(fCustomValue, 1, RoundingDirections.Nearest)
        PMC.SetPriceModValue("Base Price", fCustomValue)

        AddPricingHistory("Base Price", fCustomValue, iWindow, -1, -1, -1, "/", 87053, fValue, False)
      End If

      ' Single slider or picture slider sash only
      If riWin.CFNotSet_IsLooseSash Then
        ' Passes on IsLooseSash, IsSingleSlider and IsVinyl, or, if that fails, on IsLooseSash,
        ' IsPictureSlider and IsVinyl.
        riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
        riWin.CFNotSet_IsLooseSash = False
      End If
      bCondition = riWin.CF_IsLooseSash
      If bCondition Then
        If riWin.CFNotSet_IsSingleSlider Then
          riWin.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsSingleSlider = False
        End If
        bCondition = riWin.CF_IsSingleSlider
      End If
      If bCondition Then
        If riWin.CFNotSet_IsVinyl Then
          riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsVinyl = False
        End If
        bCondition = riWin.CF_IsVinyl
      End If
      If Not bCondition Then
        If riWin.CFNotSet_IsLooseSash Then
          riWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
          riWin.CFNotSet_IsLooseSash = False
        End If
        bCondition = riWin.CF_IsLooseSash
        If bCondition Then
          If riWin.CFNotSet_IsPictureSlider Then
            riWin.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsPictureSlider = False
          End If
          bCondition = riWin.CF_IsPictureSlider
        End If
        If bCondition Then
          If riWin.CFNotSet_IsVinyl Then
            riWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(PMC, m_iPriceBookID))
            riWin.CFNotSet_IsVinyl = False
          End If
          bCondition = riWin.CF_IsVinyl
        End If
      End If
      If bCondition Then
        ' BP0 = BP0 / SOD[VINYL]SSPS
        sQuestion = riWin.QV16_Unit_PricingLookupAnswer
        sDefault = String.Empty
        sLookup = "Sash Only Divider - Vinyl SS\PS"
        fCustomValue = DataAccess.LookupPricingAttr(sLookup, "0", sQuestion, sDefault, m_iPriceBookID)
        fValue = fCustomValue
        ' Same divide-and-round rule as the other dividers: base 180 with divisor 7 is 25.714,
        ' stored as 25.7.
        fCustomValue = PMC.GetPriceModValue("Base Price") / fCustomValue
        fCustomValue = Round(fCustomValue, 1, RoundingDirections.Nearest)
        PMC.SetPriceModValue("Base Price", fCustomValue)

        ' The "/" operator and this unit's index let the history show which divider changed this
        ' unit's Base Price.
        AddPricingHistory("Base Price", fCustomValue, iWindow, -1, -1, -1, "/", 87054, fValue, False)
      End If

    Next iWindow

  End Sub

#End Region

End Class
