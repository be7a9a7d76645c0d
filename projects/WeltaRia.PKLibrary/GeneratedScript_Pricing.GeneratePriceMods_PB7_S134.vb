Imports System.Math
Imports WeltaRia
Imports WeltaRia.Data

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Generated Pricing Algorithm"
    ''' <summary>
    ''' This applies twelve glazing pricing rules to every unit in a fixed order. Rules 1, 4, 7, 10,
    ''' 11 and 12 set "Insulated Glass Deduct", and the pairs 2/3, 5/6 and 8/9 add to "Base Price".
    ''' Rules 1-3 need a visible Hinging answer other than SDLT, while rules 4-9 need a visible SDLT
    ''' answer, so a unit matches at most one of those groups. Rules 1-9 and 11 need Oversized not
    ''' to equal "Oversized", and rule 10 needs it to, so rule 10 never combines with them.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S134(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
      ' Base Price sums are stored in a Single, so they carry about seven significant digits.
      Dim fltValue, fltBaseValue As Single
      Dim currentGrilleAppInfo As GrilleAppInfo_PB7
      Dim blnConditionsMet As Boolean
      Dim currentPMC As PriceModContainer
      Dim currentWinInfo As WindowInfo_PB7
      Dim currentWindowSetInfo As WindowSetInfo_PB7 = Nothing
      Dim iX, iY As Integer
      For iX = 0 To iWindowCount - 1
        ' m_lUnitPriceMods, lWinInfos and lGaInfos are read at the same index, so they must list
        ' units in the same order and hold at least iWindowCount entries. The arrays throw
        ' IndexOutOfRangeException when they are shorter. With iWindowCount at 0, nothing is
        ' priced.
        currentPMC = m_lUnitPriceMods.Item(iX)
        currentWinInfo = lWinInfos(iX)
        currentGrilleAppInfo = lGaInfos(iX)
        For iY = 0 To iWindowsetCount - 1
          ' The first window set whose Windows contains this unit's window is taken, and Exit For
          ' ends the search there. If no set contains it, currentWindowSetInfo is not reassigned
          ' by this loop.
          If lWsInfos(iY).windowSet.Windows.Contains(currentWinInfo.oWindow) Then
            currentWindowSetInfo = lWsInfos(iY)
            Exit For
          End If
        Next iY
        '1. Dimensional lookup 'LatitudeXDInsDeduct - French' when Question 'Hinging' is visible and 
        'Hinging' does not equal 'SDLT', 'Oversized' does not equal 'Oversized' and 
        'Standard Twin Lite Glazing' equals 'Insulated' and Question 'Standard Twin Lite Glazing' is visible and 
        'Is this an exterior door?' is True and 
        'Is this a french hinged door? (e.g. over 2x4)' is True and 
        'Is this a loose frame or window?' is False and 
        'Is this a loose glass configuration only?' is False and 
        'Is this latitude vinyl door?' is True and 
        'Is this unit a KVW Pocket Replacement unit or part?' is False
        blnConditionsMet = If((currentWinInfo.QV20_Unit_HingingAnswer = "SDLT" OrElse Not (Me.IsVisible(currentWinInfo.Q20_Unit_Hinging))), 0, 1) = 1
        ' The assignment above fails the rule when Hinging is hidden or answered SDLT. Each
        ' If(blnConditionsMet, check, False) after it is a short-circuit AND: once a check fails,
        ' the later checks are not evaluated.
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"), 0, 1) = 1, False)
        ' In Visual Basic, string = treats Nothing as an empty string. So an unanswered glazing
        ' question simply fails the "Insulated" match, with no exception.
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso Me.IsVisible(currentWinInfo.Q23_Glass_Glass), 1, 0) = 1, False)
        If blnConditionsMet Then
          ' Each custom condition is computed by CustomCondition at most once per unit. After
          ' that, the cached CF_ value is reused by every later rule in this pass. The flag is
          ' cleared only after the assignment, so it stays True if CustomCondition throws. Because
          ' each chain stops at its first failing check, a condition may stay unevaluated until a
          ' later rule reaches it.
          If currentWinInfo.CFNotSet_IsExteriorDoor Then
            currentWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsExteriorDoor
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsFrenchHinged Then
            currentWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsFrenchHinged = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsFrenchHinged
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsLooseFrameOrSash Then
            currentWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseFrameOrSash = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_IsLooseFrameOrSash)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsLooseGlass Then
            currentWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseGlass = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_IsLooseGlass)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsVinyl Then
            currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsVinyl = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsVinyl
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_KVWPocketReplacement Then
            currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
        End If
        If blnConditionsMet Then
          fltBaseValue = Me.DimensionalLookup(currentPMC.ContainingUnit, Nothing, DimensionSets.Width, False, WeltaRia.Data.RoundFirst.Top, "LatitudeXDInsDeduct - French", 0)
          fltValue = fltBaseValue
          ' "Insulated Glass Deduct" is overwritten, not added to. When several deduct rules pass
          ' for one unit, the last one in this method decides the value.
          currentPMC.SetPriceModValue("Insulated Glass Deduct", fltBaseValue)
          ' The history call passes the stored value second and the applied amount ninth. For an
          ' "=" step both are the same. Each rule passes its own number.
          AddPricingHistory("Insulated Glass Deduct", fltBaseValue, iX, -1, -1, -1, "=", 86350, fltValue, False)
        End If
        '2. Dimensional lookup 'LatitudeXDInsDeduct - French' when Question 'Hinging' is visible and 
        'Hinging' does not equal 'SDLT', 'Oversized' does not equal 'Oversized' and 
        '4500 Single Split' is False and 
        'Is this an exterior door?' is True and 
        'Is this a french hinged door? (e.g. over 2x4)' is True and 
        'Is this a loose frame or window?' is True and 
        'Is this latitude vinyl door?' is True and 
        'Is this unit a KVW Pocket Replacement unit or part?' is False
        blnConditionsMet = If((currentWinInfo.QV20_Unit_HingingAnswer = "SDLT" OrElse Not (Me.IsVisible(currentWinInfo.Q20_Unit_Hinging))), 0, 1) = 1
        ' Unlike rules 1 and 3, rule 2 has no glazing check, so it can add to Base Price whatever
        ' the glazing answer is.
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"), 0, 1) = 1, False)
        If blnConditionsMet Then
          ' Here Is4500 is checked before IsExteriorDoor. The order only changes which conditions
          ' get evaluated and cached, not whether the rule passes.
          If currentWinInfo.CFNotSet_Is4500 Then
            currentWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_Is4500 = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_Is4500)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsExteriorDoor Then
            currentWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsExteriorDoor
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsFrenchHinged Then
            currentWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsFrenchHinged = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsFrenchHinged
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsLooseFrame Then
            currentWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseFrame = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsLooseFrame
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsVinyl Then
            currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsVinyl = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsVinyl
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_KVWPocketReplacement Then
            currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
        End If
        ' Rule 3 is checked only when rule 2 failed. If rule 2 passed, blnConditionsMet is still
        ' True here, so the rule 3 checks are skipped and the Base Price step after this block
        ' runs for rule 2. Rule 2 has no action block of its own, so rules 2 and 3 act as one OR
        ' condition with a single shared action.
        If Not (blnConditionsMet) Then
          '3. Dimensional lookup 'LatitudeXDInsDeduct - French' when Question 'Hinging' is visible and 
          'Hinging' does not equal 'SDLT', 'Oversized' does not equal 'Oversized' and 
          'Standard Twin Lite Glazing' equals 'Insulated' and Question 'Standard Twin Lite Glazing' is visible and 
          'Is this an exterior door?' is True and 
          'Is this a french hinged door? (e.g. over 2x4)' is True and 
          'Is this a loose sash with fixed frame? (Wood only)' is True and 
          'Is this latitude vinyl door?' is True and 
          'Is this unit a KVW Pocket Replacement unit or part?' is False
          blnConditionsMet = If((currentWinInfo.QV20_Unit_HingingAnswer = "SDLT" OrElse Not (Me.IsVisible(currentWinInfo.Q20_Unit_Hinging))), 0, 1) = 1
          ' These are the same Hinging, Oversized and glazing preconditions as rule 1. Rule 3
          ' differs from rule 1 in requiring IsLooseSash instead of the negated
          ' IsLooseFrameOrSash.
          blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"), 0, 1) = 1, False)
          blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso Me.IsVisible(currentWinInfo.Q23_Glass_Glass), 1, 0) = 1, False)
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_IsExteriorDoor Then
              currentWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            blnConditionsMet = currentWinInfo.CF_IsExteriorDoor
          End If
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_IsFrenchHinged Then
              currentWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsFrenchHinged = False
            End If
            blnConditionsMet = currentWinInfo.CF_IsFrenchHinged
          End If
          If blnConditionsMet Then
            ' IsLooseSash, IsLooseFrame and IsLooseFrameOrSash are three separate cached
            ' conditions, each computed by its own CustomCondition call.
            If currentWinInfo.CFNotSet_IsLooseSash Then
              currentWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsLooseSash = False
            End If
            blnConditionsMet = currentWinInfo.CF_IsLooseSash
          End If
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_IsVinyl Then
              currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsVinyl = False
            End If
            blnConditionsMet = currentWinInfo.CF_IsVinyl
          End If
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_KVWPocketReplacement Then
              currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_KVWPocketReplacement = False
            End If
            blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
          End If
        End If
        ' This is the action shared by rules 2 and 3. It runs at most once per unit, whether one
        ' or both of those rules would pass.
        If blnConditionsMet Then
          fltBaseValue = Me.DimensionalLookup(currentPMC.ContainingUnit, Nothing, DimensionSets.Width, False, WeltaRia.Data.RoundFirst.Top, "LatitudeXDInsDeduct - French", 0)
          fltValue = fltBaseValue
          ' This adds to whatever Base Price already holds, so each add step that runs in this
          ' pass stacks on the previous one. For example, a Base Price of 500 and a lookup of 35
          ' give 535. The history then gets 535 as the stored value and 35 with "+" as the
          ' operand.
          fltBaseValue = currentPMC.GetPriceModValue("Base Price") + fltBaseValue
          currentPMC.SetPriceModValue("Base Price", fltBaseValue)
          AddPricingHistory("Base Price", fltBaseValue, iX, -1, -1, -1, "+", 86351, fltValue, False)
        End If
        '4. Dimensional lookup 'LatitudeXDSDLTInsDeduct - DS' when Question 'Hinging' is visible and 
        'Hinging' equals 'SDLT', 'Oversized' does not equal 'Oversized' and 
        'Standard Twin Lite Glazing' equals 'Insulated' and Question 'Standard Twin Lite Glazing' is visible and 
        'Is the direct set' is True and 
        'Is this an exterior door?' is True and 
        'Is this a loose glass configuration only?' is False and 
        'Is this latitude vinyl door?' is True and 
        'Is this unit a KVW Pocket Replacement unit or part?' is False
        blnConditionsMet = If((currentWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso Me.IsVisible(currentWinInfo.Q20_Unit_Hinging)), 1, 0) = 1
        ' In this SDLT group, Hinging must be visible and must equal SDLT, the reverse of rules
        ' 1-3. So rules 4-9 never run for a unit that matched rules 1-3.
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"), 0, 1) = 1, False)
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso Me.IsVisible(currentWinInfo.Q23_Glass_Glass), 1, 0) = 1, False)
        If blnConditionsMet Then
          ' IsDirectSet is the first custom condition in rules 4 to 9. Its cached value therefore
          ' decides between the direct-set rules (4-6) and the others (7-9) before any later
          ' condition is computed.
          If currentWinInfo.CFNotSet_IsDirectSet Then
            currentWinInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsDirectSet = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsDirectSet
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsExteriorDoor Then
            currentWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsExteriorDoor
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsLooseGlass Then
            currentWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseGlass = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_IsLooseGlass)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsVinyl Then
            currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsVinyl = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsVinyl
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_KVWPocketReplacement Then
            currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
        End If
        If blnConditionsMet Then
          fltBaseValue = Me.DimensionalLookup(currentPMC.ContainingUnit, Nothing, DimensionSets.Width, False, WeltaRia.Data.RoundFirst.Top, "LatitudeXDSDLTInsDeduct - DS", 0)
          fltValue = fltBaseValue
          currentPMC.SetPriceModValue("Insulated Glass Deduct", fltBaseValue)
          AddPricingHistory("Insulated Glass Deduct", fltBaseValue, iX, -1, -1, -1, "=", 86352, fltValue, False)
        End If
        '5. Dimensional lookup 'LatitudeXDSDLTInsDeduct - DS' when Question 'Hinging' is visible and 
        'Hinging' equals 'SDLT', 'Oversized' does not equal 'Oversized' and 
        '4500 Single Split' is False and 
        'Is the direct set' is True and 
        'Is this an exterior door?' is True and 
        'Is this a loose frame or window?' is True and 
        'Is this latitude vinyl door?' is True and 
        'Is this unit a KVW Pocket Replacement unit or part?' is False
        blnConditionsMet = If((currentWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso Me.IsVisible(currentWinInfo.Q20_Unit_Hinging)), 1, 0) = 1
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"), 0, 1) = 1, False)
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_Is4500 Then
            currentWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_Is4500 = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_Is4500)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsDirectSet Then
            currentWinInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsDirectSet = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsDirectSet
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsExteriorDoor Then
            currentWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsExteriorDoor
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsLooseFrame Then
            currentWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseFrame = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsLooseFrame
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsVinyl Then
            currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsVinyl = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsVinyl
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_KVWPocketReplacement Then
            currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
        End If
        ' This follows the same pattern as rules 2 and 3. Rule 6 is checked only when rule 5
        ' failed, and the Base Price step after this block serves both rules.
        If Not (blnConditionsMet) Then
          '6. Dimensional lookup 'LatitudeXDSDLTInsDeduct - DS' when Question 'Hinging' is visible and 
          'Hinging' equals 'SDLT', 'Oversized' does not equal 'Oversized' and 
          'Standard Twin Lite Glazing' equals 'No Glass' and Question 'Standard Twin Lite Glazing' is visible and 
          'Is the direct set' is True and 
          'Is this an exterior door?' is True and 
          'Is this latitude vinyl door?' is True and 
          'Is this unit a KVW Pocket Replacement unit or part?' is False
          blnConditionsMet = If((currentWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso Me.IsVisible(currentWinInfo.Q20_Unit_Hinging)), 1, 0) = 1
          blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"), 0, 1) = 1, False)
          ' Rule 6 matches a "No Glass" answer where rules 4, 7 and 9 need "Insulated". It has no
          ' loose-frame or loose-glass check.
          blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso Me.IsVisible(currentWinInfo.Q23_Glass_Glass), 1, 0) = 1, False)
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_IsDirectSet Then
              currentWinInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsDirectSet = False
            End If
            blnConditionsMet = currentWinInfo.CF_IsDirectSet
          End If
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_IsExteriorDoor Then
              currentWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            blnConditionsMet = currentWinInfo.CF_IsExteriorDoor
          End If
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_IsVinyl Then
              currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsVinyl = False
            End If
            blnConditionsMet = currentWinInfo.CF_IsVinyl
          End If
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_KVWPocketReplacement Then
              currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_KVWPocketReplacement = False
            End If
            blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
          End If
        End If
        If blnConditionsMet Then
          fltBaseValue = Me.DimensionalLookup(currentPMC.ContainingUnit, Nothing, DimensionSets.Width, False, WeltaRia.Data.RoundFirst.Top, "LatitudeXDSDLTInsDeduct - DS", 0)
          fltValue = fltBaseValue
          fltBaseValue = currentPMC.GetPriceModValue("Base Price") + fltBaseValue
          currentPMC.SetPriceModValue("Base Price", fltBaseValue)
          AddPricingHistory("Base Price", fltBaseValue, iX, -1, -1, -1, "+", 86353, fltValue, False)
        End If
        '7. Dimensional lookup 'LatitudeXDSDLTInsDeduct - SS' when Question 'Hinging' is visible and 
        'Hinging' equals 'SDLT', 'Oversized' does not equal 'Oversized' and 
        'Standard Twin Lite Glazing' equals 'Insulated' and Question 'Standard Twin Lite Glazing' is visible and 
        'Is the direct set' is False and 
        'Is this an exterior door?' is True and 
        'Is this a loose frame or window?' is False and 
        'Is this a loose glass configuration only?' is False and 
        'Is this latitude vinyl door?' is True and 
        'Is this unit a KVW Pocket Replacement unit or part?' is False
        blnConditionsMet = If((currentWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso Me.IsVisible(currentWinInfo.Q20_Unit_Hinging)), 1, 0) = 1
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"), 0, 1) = 1, False)
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso Me.IsVisible(currentWinInfo.Q23_Glass_Glass), 1, 0) = 1, False)
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsDirectSet Then
            currentWinInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsDirectSet = False
          End If
          ' This tests the negation of the same cached IsDirectSet used by rules 4 to 6. So rules
          ' 4 and 7 never both pass for one unit, and at most one of the 5/6 and 8/9 Base Price
          ' steps runs.
          blnConditionsMet = Not (currentWinInfo.CF_IsDirectSet)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsExteriorDoor Then
            currentWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsExteriorDoor
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsLooseFrameOrSash Then
            currentWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseFrameOrSash = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_IsLooseFrameOrSash)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsLooseGlass Then
            currentWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseGlass = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_IsLooseGlass)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsVinyl Then
            currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsVinyl = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsVinyl
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_KVWPocketReplacement Then
            currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
        End If
        If blnConditionsMet Then
          fltBaseValue = Me.DimensionalLookup(currentPMC.ContainingUnit, Nothing, DimensionSets.Width, False, WeltaRia.Data.RoundFirst.Top, "LatitudeXDSDLTInsDeduct - SS", 0)
          fltValue = fltBaseValue
          currentPMC.SetPriceModValue("Insulated Glass Deduct", fltBaseValue)
          AddPricingHistory("Insulated Glass Deduct", fltBaseValue, iX, -1, -1, -1, "=", 86354, fltValue, False)
        End If
        '8. Dimensional lookup 'LatitudeXDSDLTInsDeduct - SS' when Question 'Hinging' is visible and 
        'Hinging' equals 'SDLT', 'Oversized' does not equal 'Oversized' and 
        '4500 Single Split' is False and 
        'Is the direct set' is False and 
        'Is this an exterior door?' is True and 
        'Is this a loose frame or window?' is True and 
        'Is this latitude vinyl door?' is True and 
        'Is this unit a KVW Pocket Replacement unit or part?' is False
        blnConditionsMet = If((currentWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso Me.IsVisible(currentWinInfo.Q20_Unit_Hinging)), 1, 0) = 1
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"), 0, 1) = 1, False)
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_Is4500 Then
            currentWinInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_Is4500 = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_Is4500)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsDirectSet Then
            currentWinInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsDirectSet = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_IsDirectSet)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsExteriorDoor Then
            currentWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsExteriorDoor = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsExteriorDoor
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsLooseFrame Then
            currentWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseFrame = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsLooseFrame
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsVinyl Then
            currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsVinyl = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsVinyl
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_KVWPocketReplacement Then
            currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
        End If
        ' This follows the same pattern again. Rule 9 is checked only when rule 8 failed, and the
        ' Base Price step after this block serves both rules.
        If Not (blnConditionsMet) Then
          '9. Dimensional lookup 'LatitudeXDSDLTInsDeduct - SS' when Question 'Hinging' is visible and 
          'Hinging' equals 'SDLT', 'Oversized' does not equal 'Oversized' and 
          'Standard Twin Lite Glazing' equals 'Insulated' and Question 'Standard Twin Lite Glazing' is visible and 
          'Is the direct set' is False and 
          'Is this an exterior door?' is True and 
          'Is this a loose sash with fixed frame? (Wood only)' is True and 
          'Is this latitude vinyl door?' is True and 
          'Is this unit a KVW Pocket Replacement unit or part?' is False
          blnConditionsMet = If((currentWinInfo.QV20_Unit_HingingAnswer = "SDLT" AndAlso Me.IsVisible(currentWinInfo.Q20_Unit_Hinging)), 1, 0) = 1
          blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"), 0, 1) = 1, False)
          blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso Me.IsVisible(currentWinInfo.Q23_Glass_Glass), 1, 0) = 1, False)
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_IsDirectSet Then
              currentWinInfo.CF_IsDirectSet = CustomCondition("IsDirectSet", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsDirectSet = False
            End If
            blnConditionsMet = Not (currentWinInfo.CF_IsDirectSet)
          End If
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_IsExteriorDoor Then
              currentWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsExteriorDoor = False
            End If
            blnConditionsMet = currentWinInfo.CF_IsExteriorDoor
          End If
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_IsLooseSash Then
              currentWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsLooseSash = False
            End If
            blnConditionsMet = currentWinInfo.CF_IsLooseSash
          End If
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_IsVinyl Then
              currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_IsVinyl = False
            End If
            blnConditionsMet = currentWinInfo.CF_IsVinyl
          End If
          If blnConditionsMet Then
            If currentWinInfo.CFNotSet_KVWPocketReplacement Then
              currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
              currentWinInfo.CFNotSet_KVWPocketReplacement = False
            End If
            blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
          End If
        End If
        If blnConditionsMet Then
          fltBaseValue = Me.DimensionalLookup(currentPMC.ContainingUnit, Nothing, DimensionSets.Width, False, WeltaRia.Data.RoundFirst.Top, "LatitudeXDSDLTInsDeduct - SS", 0)
          fltValue = fltBaseValue
          fltBaseValue = currentPMC.GetPriceModValue("Base Price") + fltBaseValue
          currentPMC.SetPriceModValue("Base Price", fltBaseValue)
          AddPricingHistory("Base Price", fltBaseValue, iX, -1, -1, -1, "+", 86355, fltValue, False)
        End If
        '10. Lookup 'LatitudeSPOversizedInsDefault' by height for 'Insulated Glass Deduct' when 
        'Oversized' equals 'Oversized' and 
        'Standard Twin Lite Glazing' equals 'Insulated' and Question 'Standard Twin Lite Glazing' is visible and 
        'Is this a loose glass configuration only?' is False and 
        'Is this a sliding door?' is True and 
        'Is this latitude vinyl door?' is True and 
        'Is this unit a KVW Pocket Replacement unit or part?' is False
        blnConditionsMet = currentWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
        ' Rule 10 checks no Hinging answer. It is the only rule here that needs Oversized to equal
        ' "Oversized".
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso Me.IsVisible(currentWinInfo.Q23_Glass_Glass), 1, 0) = 1, False)
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsLooseGlass Then
            currentWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseGlass = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_IsLooseGlass)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsSlidingDoor Then
            currentWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsSlidingDoor = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsSlidingDoor
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsVinyl Then
            currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsVinyl = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsVinyl
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_KVWPocketReplacement Then
            currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
        End If
        If blnConditionsMet Then
          ' Unlike the other rules, rule 10 looks up by the unit's height through
          ' DataAccess.LookupPricingDim. fltBaseValue holds the height only until the lookup
          ' result replaces it, so the history gets the result as both the stored value and the
          ' operand.
          fltBaseValue = currentPMC.ContainingUnit.Height
          fltValue = DataAccess.LookupPricingDim("LatitudeSPOversizedInsDefault", "0", fltBaseValue, 0, 0, m_iPriceBookID)
          ' From here on, fltBaseValue holds the lookup result rather than the height.
          fltBaseValue = fltValue
          currentPMC.SetPriceModValue("Insulated Glass Deduct", fltBaseValue)
          AddPricingHistory("Insulated Glass Deduct", fltBaseValue, iX, -1, -1, -1, "=", 86356, fltValue, False)
        End If
        '11. Dimensional lookup 'LatitudeBasementInsDeduct' when 
        'Oversized' does not equal 'Oversized' and 
        'Standard Twin Lite Glazing' equals 'Insulated' and Question 'Standard Twin Lite Glazing' is visible and 
        'Is this a basement unit or part?' is True and 
        'Is this a loose glass configuration only?' is False and 
        'Is this latitude vinyl door?' is True and 
        'Is this unit a KVW Pocket Replacement unit or part?' is False
        blnConditionsMet = currentWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
        ' Rule 11 checks no Hinging answer, so a unit can match it as well as rule 1, 4 or 7. Rule
        ' 11 runs after those, so its deduct replaces theirs.
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso Me.IsVisible(currentWinInfo.Q23_Glass_Glass), 1, 0) = 1, False)
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsBasement Then
            currentWinInfo.CF_IsBasement = CustomCondition("IsBasement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsBasement = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsBasement
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsLooseGlass Then
            currentWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsLooseGlass = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_IsLooseGlass)
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsVinyl Then
            currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsVinyl = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsVinyl
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_KVWPocketReplacement Then
            currentWinInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_KVWPocketReplacement = False
          End If
          blnConditionsMet = Not (currentWinInfo.CF_KVWPocketReplacement)
        End If
        If blnConditionsMet Then
          fltBaseValue = Me.DimensionalLookup(currentPMC.ContainingUnit, Nothing, DimensionSets.Width, False, WeltaRia.Data.RoundFirst.Top, "LatitudeBasementInsDeduct", 0)
          fltValue = fltBaseValue
          currentPMC.SetPriceModValue("Insulated Glass Deduct", fltBaseValue)
          AddPricingHistory("Insulated Glass Deduct", fltBaseValue, iX, -1, -1, -1, "=", 86357, fltValue, False)
        End If
        '12. Set 'Insulated Glass Deduct' when 'Component Part Type' is visible and 
        'Component Part Type' equals 'Glazing Bead' and 
        ''Standard Twin Lite Glazing'' equals 'Insulated' and Question ''Standard Twin Lite Glazing'' is visible and 
        'Is this a component part of a kit? (i.e. removable glazing bead, etc.)' is True and 
        'Is this latitude vinyl door?' is True
        blnConditionsMet = If((currentWinInfo.QV45_Unit_ComponentPartTypeAnswer = "Glazing Bead" AndAlso Me.IsVisible(currentWinInfo.Q45_Unit_ComponentPartType)), 1, 0) = 1
        ' Rule 12 checks neither Oversized nor KVW Pocket Replacement. It applies to any visible
        ' Glazing Bead component on a vinyl unit with insulated glazing.
        blnConditionsMet = If(blnConditionsMet, If((currentWinInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso Me.IsVisible(currentWinInfo.Q23_Glass_Glass), 1, 0) = 1, False)
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsComponentPartKit Then
            currentWinInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsComponentPartKit = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsComponentPartKit
        End If
        If blnConditionsMet Then
          If currentWinInfo.CFNotSet_IsVinyl Then
            currentWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currentPMC, m_iPriceBookID))
            currentWinInfo.CFNotSet_IsVinyl = False
          End If
          blnConditionsMet = currentWinInfo.CF_IsVinyl
        End If
        If blnConditionsMet Then
          ' This is a fixed 0, not a lookup. As the last deduct step in the loop, it replaces any
          ' deduct that rules 1, 4, 7, 10 or 11 set for this unit.
          fltBaseValue = 0
          fltValue = fltBaseValue
          currentPMC.SetPriceModValue("Insulated Glass Deduct", fltBaseValue)
          AddPricingHistory("Insulated Glass Deduct", fltBaseValue, iX, -1, -1, -1, "=", 86358, fltValue, False)
        End If
      Next iX
    End Sub
#End Region
End Class
