' Walks every window of a priced unit. For each window that matches at least one of fourteen rule
' groups, it writes the negated custom value "ReturnExtraStatHrdwDeduct" into that window's
' "Stationary Hardware" price modifier and logs the change under case 85172. Windows, grille infos
' and price-modifier containers are paired only by index, so lWinInfos, lGaInfos and
' m_lUnitPriceMods must line up. Each named custom condition is fetched lazily and cached on the
' WindowInfo_PB7 through a CFNotSet_/CF_ flag pair, so later groups reuse a result rather than
' recompute it. The groups form an OR of AND-chains, and each runs only while no earlier group has
' matched.
Imports WeltaRia.DSOS

Partial Public Class GeneratedScript_Pricing

  Inherits NonCS_Pricing

#Region " !To Be Customized! "

#Region " Pricing Condition Functions "

#Region " Global Conditions "

#End Region ' Global

  ' !!Open Window Sets!!

  ' !!Open Walls!!

  ' !!Open Windows!!

  ' !!Open Sub Units!!


    ''' <summary>
    ''' Case 85172
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB7_S76(iWindowCount As Integer,
                                                         iMullCount As Integer,
                                                         iWindowsetCount As Integer,
                                                         oWrap As AVSAWrapping,
                                                         wrapProps As WrapInfo_PB7,
                                                         lWsInfos() As WindowSetInfo_PB7,
                                                         lMullInfos() As MullInfo_PB7,
                                                         lWinInfos() As WindowInfo_PB7,
                                                         lGaInfos() As GrilleAppInfo_PB7,
                                                         lGlassInfos()() As GlassInfo_PB7,
                                                         lSlabInfos()() As SlabInfo_PB7,
                                                         lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' fOldPrice is assigned only once, from the already-negated deduction just before logging,
        ' so the history entry records the same value as both old and new price. bCondition
        ' carries the running result: inside a group it is the AND of the checks so far, and
        ' between groups it stays True once any group has matched.
        Dim fReturnExtraStatHrdwDeduct As Single, fOldPrice As Single
        Dim oWs As WindowSetInfo_PB7 = Nothing
        Dim ga As GrilleAppInfo_PB7
        Dim bCondition As Boolean
        Dim w As WindowInfo_PB7, pmc As PriceModContainer
        Dim iWinCt As Integer
' iWindowCount bounds the loop, not the array lengths. A count of zero or less prices nothing, and
' a count larger than lWinInfos or lGaInfos raises IndexOutOfRangeException on the first index
' past their end.
For iWinCt = 0 To iWindowCount - 1
    ' The container is taken from the same position as the window, so m_lUnitPriceMods must hold
    ' one container per window in window order. It is the context passed to every CustomCondition
    ' and CustomValue call below, and it is the target of the final SetPriceModValue.
    pmc = m_lUnitPriceMods.Item(iWinCt)
    w = lWinInfos(iWinCt)
    ga = lGaInfos(iWinCt)
    Dim iWsIndex As Integer
    ' Scans the window sets for the one whose Windows list contains this window.
    ' ArrayList.Contains compares with Equals, and Exit For keeps the first matching set if the
    ' window appears in more than one.
    For iWsIndex = 0 To iWindowsetCount - 1
        ' CType throws InvalidCastException if the object in Windows is not an ArrayList. If
        ' Windows is Nothing, the Contains call throws NullReferenceException instead.
        If CType(lWsInfos(iWsIndex).windowSet.Windows, ArrayList).Contains(w.oWindow) Then
            oWs = lWsInfos(iWsIndex)
            Exit For
        End If
    Next


  ' Converted 85172
  If w.CFNotSet_IsCasement Then
    ' This lazy-cache step is repeated for every condition below. A True CFNotSet_ flag means the
    ' value has not been computed yet, so CustomCondition is called once with this window's
    ' container and m_iPriceBookID. The answer is stored in the CF_ field and the flag is cleared,
    ' so every later check of the same condition on this WindowInfo_PB7 reads the stored value
    ' instead of calling again.
    w.CF_IsCasement = CustomCondition("IsCasement", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
    w.CFNotSet_IsCasement = False
  End If
  ' Group 1 requires IsCasement, not IsForgent, not IsOctagon, not IsOversizedCsPricedAsPicture,
  ' not IsStandardVinylSegHead, IsSubUnitIncludedFrame and not IsVistaLuxe. Each check runs only
  ' while bCondition is still True. A failed check therefore leaves every condition after it in
  ' the group uncomputed, with its flag still set.
  bCondition = w.CF_IsCasement
  If bCondition Then
    If w.CFNotSet_IsForgent Then
      w.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsForgent = False
    End If
    ' A Not check passes when the cached condition is False. For example, a casement with
    ' IsForgent True sets bCondition to False here, skips the rest of group 1 and moves straight
    ' into group 2.
    bCondition = Not w.CF_IsForgent
  End If
  If bCondition Then
    If w.CFNotSet_IsOctagon Then
      w.CF_IsOctagon = CustomCondition("IsOctagon", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsOctagon = False
    End If
    bCondition = Not w.CF_IsOctagon
  End If
  If bCondition Then
    If w.CFNotSet_IsOversizedCsPricedAsPicture Then
      w.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsOversizedCsPricedAsPicture = False
    End If
    bCondition = Not w.CF_IsOversizedCsPricedAsPicture
  End If
  If bCondition Then
    If w.CFNotSet_IsStandardVinylSegHead Then
      w.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsStandardVinylSegHead = False
    End If
    bCondition = Not w.CF_IsStandardVinylSegHead
  End If
  If bCondition Then
    If w.CFNotSet_IsSubUnitIncludedFrame Then
      w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsSubUnitIncludedFrame = False
    End If
    bCondition = w.CF_IsSubUnitIncludedFrame
  End If
  If bCondition Then
    If w.CFNotSet_IsVistaLuxe Then
      w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsVistaLuxe = False
    End If
    bCondition = Not w.CF_IsVistaLuxe
  End If

  ' Group 2 runs only when group 1 failed, and requires IsAwning, not IsForgent,
  ' IsSubUnitIncludedFrame and not IsVistaLuxe. If group 1 already evaluated IsForgent, its flag
  ' is False and no second CustomCondition call is made. A window that is not a casement reaches
  ' here with IsForgent still unset and computes it now.
  If Not bCondition Then
    If w.CFNotSet_IsAwning Then
      w.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsAwning = False
    End If
    bCondition = w.CF_IsAwning
    If bCondition Then
      If w.CFNotSet_IsForgent Then
        w.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsForgent = False
      End If
      bCondition = Not w.CF_IsForgent
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
  End If

  ' Group 3 repeats the group 2 tail, with IsCasementBay as the type test.
  If Not bCondition Then
    If w.CFNotSet_IsCasementBay Then
      w.CF_IsCasementBay = CustomCondition("IsCasementBay", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsCasementBay = False
    End If
    bCondition = w.CF_IsCasementBay
    If bCondition Then
      If w.CFNotSet_IsForgent Then
        w.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsForgent = False
      End If
      bCondition = Not w.CF_IsForgent
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
  End If

  ' Group 4 repeats the same tail, with IsCasementBow as the type test.
  If Not bCondition Then
    If w.CFNotSet_IsCasementBow Then
      w.CF_IsCasementBow = CustomCondition("IsCasementBow", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsCasementBow = False
    End If
    bCondition = w.CF_IsCasementBow
    If bCondition Then
      If w.CFNotSet_IsForgent Then
        w.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsForgent = False
      End If
      bCondition = Not w.CF_IsForgent
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
  End If

  ' Group 5 checks not IsForgent first, then IsInswingCasement, not IsOversized,
  ' IsSubUnitIncludedFrame and not IsVistaLuxe. Because IsForgent is tested before the type
  ' condition, a Forgent window fails here without ever evaluating IsInswingCasement, so that flag
  ' stays set.
  If Not bCondition Then
    If w.CFNotSet_IsForgent Then
      w.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsForgent = False
    End If
    bCondition = Not w.CF_IsForgent
    If bCondition Then
      If w.CFNotSet_IsInswingCasement Then
        w.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsInswingCasement = False
      End If
      bCondition = w.CF_IsInswingCasement
    End If
    If bCondition Then
      If w.CFNotSet_IsOversized Then
        w.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsOversized = False
      End If
      bCondition = Not w.CF_IsOversized
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
  End If

  ' Group 6 has the same shape as group 5, with IsInswingFrenchCasement as the type test.
  If Not bCondition Then
    If w.CFNotSet_IsForgent Then
      w.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsForgent = False
    End If
    bCondition = Not w.CF_IsForgent
    If bCondition Then
      If w.CFNotSet_IsInswingFrenchCasement Then
        w.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsInswingFrenchCasement = False
      End If
      bCondition = w.CF_IsInswingFrenchCasement
    End If
    If bCondition Then
      If w.CFNotSet_IsOversized Then
        w.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsOversized = False
      End If
      bCondition = Not w.CF_IsOversized
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
  End If

  ' Group 7 has the same shape, with IsFrenchCasement as the type test.
  If Not bCondition Then
    If w.CFNotSet_IsForgent Then
      w.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
      w.CFNotSet_IsForgent = False
    End If
    bCondition = Not w.CF_IsForgent
    If bCondition Then
      If w.CFNotSet_IsFrenchCasement Then
        w.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsFrenchCasement = False
      End If
      bCondition = w.CF_IsFrenchCasement
    End If
    If bCondition Then
      If w.CFNotSet_IsOversized Then
        w.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsOversized = False
      End If
      bCondition = Not w.CF_IsOversized
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
  End If

  ' Group 8 opens with a question answer rather than a custom condition: the Unit_Model answer
  ' must equal "Replacement" and the question must be visible. AndAlso skips IsVisible when the
  ' text differs. A Nothing string compares equal to empty in VB, so a missing answer simply fails
  ' without an exception. The tail is IsCasement, not IsForgent, IsSubUnitIncludedFrame and not
  ' IsVistaLuxe.
  If Not bCondition Then
    bCondition = (w.QV35_Unit_ModelAnswer = "Replacement" AndAlso IsVisible(w.Q35_Unit_Model))
    If bCondition Then
      If w.CFNotSet_IsCasement Then
        w.CF_IsCasement = CustomCondition("IsCasement", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsCasement = False
      End If
      bCondition = w.CF_IsCasement
    End If
    If bCondition Then
      If w.CFNotSet_IsForgent Then
        w.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsForgent = False
      End If
      bCondition = Not w.CF_IsForgent
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
  End If

  ' Group 9 is group 8 with IsAwning in place of IsCasement. A "Replacement" window that failed
  ' group 8 repeats the answer test here, and IsForgent, IsSubUnitIncludedFrame and IsVistaLuxe
  ' come from the cache if group 8 got that far.
  If Not bCondition Then
    bCondition = (w.QV35_Unit_ModelAnswer = "Replacement" AndAlso IsVisible(w.Q35_Unit_Model))
    If bCondition Then
      If w.CFNotSet_IsAwning Then
        w.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsAwning = False
      End If
      bCondition = w.CF_IsAwning
    End If
    If bCondition Then
      If w.CFNotSet_IsForgent Then
        w.CF_IsForgent = CustomCondition("IsForgent", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsForgent = False
      End If
      bCondition = Not w.CF_IsForgent
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
  End If

  ' Group 10 is the only group without the frame and VistaLuxe tail. The Hinging answer must be
  ' "S" with the question visible, and both Is4500 and IsTiltTurn must be True.
  If Not bCondition Then
    bCondition = (w.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(w.Q20_Unit_Hinging))
    If bCondition Then
      If w.CFNotSet_Is4500 Then
        w.CF_Is4500 = CustomCondition("Is4500", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_Is4500 = False
      End If
      bCondition = w.CF_Is4500
    End If
    If bCondition Then
      If w.CFNotSet_IsTiltTurn Then
        w.CF_IsTiltTurn = CustomCondition("IsTiltTurn", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsTiltTurn = False
      End If
      bCondition = w.CF_IsTiltTurn
    End If
  End If

  ' Groups 11 to 14 differ only in the nominal size they accept. Each then requires IsAwning, not
  ' IsOversized, IsSubUnitIncludedFrame, not IsVinyl, not IsVistaLuxe and IsVivante. One answer
  ' string can equal at most one of the four sizes, so at most one of these groups passes its
  ' first test. For example, "3-0x4-0" fails here at once, leaves IsVinyl and IsVivante untouched
  ' and is matched in the next group.
  If Not bCondition Then
    bCondition = (w.QV17_Unit_NominalSizeAnswer = "2-6x4-0" AndAlso IsVisible(w.Q17_Unit_NominalSize))
    If bCondition Then
      If w.CFNotSet_IsAwning Then
        w.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsAwning = False
      End If
      bCondition = w.CF_IsAwning
    End If
    If bCondition Then
      If w.CFNotSet_IsOversized Then
        w.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsOversized = False
      End If
      bCondition = Not w.CF_IsOversized
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVinyl Then
        w.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVinyl = False
      End If
      bCondition = Not w.CF_IsVinyl
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
    If bCondition Then
      If w.CFNotSet_IsVivante Then
        w.CF_IsVivante = CustomCondition("IsVivante", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVivante = False
      End If
      bCondition = w.CF_IsVivante
    End If
  End If

  ' Group 12 runs the same chain for "3-0x4-0". IsAwning and the later conditions may already be
  ' cached from groups 2 or 9.
  If Not bCondition Then
    bCondition = (w.QV17_Unit_NominalSizeAnswer = "3-0x4-0" AndAlso IsVisible(w.Q17_Unit_NominalSize))
    If bCondition Then
      If w.CFNotSet_IsAwning Then
        w.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsAwning = False
      End If
      bCondition = w.CF_IsAwning
    End If
    If bCondition Then
      If w.CFNotSet_IsOversized Then
        w.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsOversized = False
      End If
      bCondition = Not w.CF_IsOversized
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVinyl Then
        w.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVinyl = False
      End If
      bCondition = Not w.CF_IsVinyl
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
    If bCondition Then
      If w.CFNotSet_IsVivante Then
        w.CF_IsVivante = CustomCondition("IsVivante", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVivante = False
      End If
      bCondition = w.CF_IsVivante
    End If
  End If

  ' Group 13 runs the same chain for "4-0x4-0".
  If Not bCondition Then
    bCondition = (w.QV17_Unit_NominalSizeAnswer = "4-0x4-0" AndAlso IsVisible(w.Q17_Unit_NominalSize))
    If bCondition Then
      If w.CFNotSet_IsAwning Then
        w.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsAwning = False
      End If
      bCondition = w.CF_IsAwning
    End If
    If bCondition Then
      If w.CFNotSet_IsOversized Then
        w.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsOversized = False
      End If
      bCondition = Not w.CF_IsOversized
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVinyl Then
        w.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVinyl = False
      End If
      bCondition = Not w.CF_IsVinyl
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
    If bCondition Then
      If w.CFNotSet_IsVivante Then
        w.CF_IsVivante = CustomCondition("IsVivante", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVivante = False
      End If
      bCondition = w.CF_IsVivante
    End If
  End If

  ' Group 14 runs the same chain for "3-6x4-0". It is the last chance, so a window failing here
  ' ends with bCondition False and gets no price change.
  If Not bCondition Then
    bCondition = (w.QV17_Unit_NominalSizeAnswer = "3-6x4-0" AndAlso IsVisible(w.Q17_Unit_NominalSize))
    If bCondition Then
      If w.CFNotSet_IsAwning Then
        w.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsAwning = False
      End If
      bCondition = w.CF_IsAwning
    End If
    If bCondition Then
      If w.CFNotSet_IsOversized Then
        w.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsOversized = False
      End If
      bCondition = Not w.CF_IsOversized
    End If
    If bCondition Then
      If w.CFNotSet_IsSubUnitIncludedFrame Then
        w.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsSubUnitIncludedFrame = False
      End If
      bCondition = w.CF_IsSubUnitIncludedFrame
    End If
    If bCondition Then
      If w.CFNotSet_IsVinyl Then
        w.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVinyl = False
      End If
      bCondition = Not w.CF_IsVinyl
    End If
    If bCondition Then
      If w.CFNotSet_IsVistaLuxe Then
        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVistaLuxe = False
      End If
      bCondition = Not w.CF_IsVistaLuxe
    End If
    If bCondition Then
      If w.CFNotSet_IsVivante Then
        w.CF_IsVivante = CustomCondition("IsVivante", New NonCS_Pricing.CustomPricingConditionParam(pmc, m_iPriceBookID))
        w.CFNotSet_IsVivante = False
      End If
      bCondition = w.CF_IsVivante
    End If
  End If

  ' bCondition is True here only if one of the fourteen groups matched, because each group either
  ' ends True or leaves it False for the next group.
  If bCondition Then
    ' The amount is not derived in this method. CustomValue supplies it from this window's
    ' container and price book.
    fReturnExtraStatHrdwDeduct = CustomValue("ReturnExtraStatHrdwDeduct", New NonCS_Pricing.CustomPricingValueParam(pmc, m_iPriceBookID))
    ' Negation turns the returned amount into a deduction, so a return of 25 becomes -25. A
    ' negative return such as -5 becomes +5.
    fReturnExtraStatHrdwDeduct = (fReturnExtraStatHrdwDeduct * -1)
    ' The copy is taken after negation, so in the history entry the old and new amounts are
    ' identical, for example both -25.
    fOldPrice = fReturnExtraStatHrdwDeduct
    ' Passes the signed amount to this window's "Stationary Hardware" modifier. This method makes
    ' no such call for windows that matched no group.
    pmc.SetPriceModValue("Stationary Hardware", fReturnExtraStatHrdwDeduct)

    ' Records the change against window iWinCt with "=" as the operation and 85172 as the case
    ' number. It passes -1 for each of the three arguments between the window index and the
    ' operation string.
    AddPricingHistory("Stationary Hardware", fReturnExtraStatHrdwDeduct, iWinCt, -1, -1, -1, "=", 85172, fOldPrice, False)
  End If
Next iWinCt


    End Sub


#End Region ' Get Pricing Conditions


#End Region ' !To Be Customized!


End Class
