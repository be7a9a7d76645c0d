' Applies a fixed sequence of seven conditional price modifications to every window, changing the
' Screen, Base Price and Interior Laminate entries of that window's PriceModContainer and logging
' each change through AddPricingHistory. Each rule is an AND chain of conditions, and some rules
' accept any of several chains. Named conditions are computed at most once per window pass:
' CustomCondition is called only while the matching CFNotSet_ flag is set, and the result is kept
' on the window info. The rules must run in this order because later ones read values that earlier
' ones changed: Base Price is scaled before Interior Laminate copies it, and Screen is scaled
' before it is added to Interior Laminate.
Partial Public Class GeneratedScript_Pricing : Inherits NonCS_Pricing
    '------------------------------------------------------------------------------------------------------------------------------------------''
    ''                                                              PB7                                                                         ''
    ''------------------------------------------------------------------------------------------------------------------------------------------''
    ''Code is not in the PB Script module, but since it has converted code it is stored here and compiled in the PK library never as CS
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S147(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
Dim windowsetInfo As WindowSetInfo_PB7 = Nothing ' Set to something so that it doesn't crash if the code below makes it past the null checks forthe IUs in case it could be referenced in the future.
Dim grilleInfo As GrilleAppInfo_PB7
Dim dValue3 As Single
Dim dCurrVal As Single
Dim sCurrLookupAnswer As String
Dim sFamilyLookupAnswer As String
Dim priceLookup3 As String
Dim bConditionResult As Boolean
Dim oPMC As PriceModContainer
Dim winInfo As WindowInfo_PB7
Dim iwinIndex As Integer
Dim iwsIndex As Integer
' The same index addresses m_lUnitPriceMods, lWinInfos and lGaInfos, so each must hold at least
' iWindowCount entries in matching order. A count of zero leaves every container untouched.
For iwinIndex = 0 To iWindowCount - 1
oPMC = m_lUnitPriceMods.Item(iwinIndex) 'set the price mod container of the current window
winInfo = lWinInfos(iwinIndex)
grilleInfo = lGaInfos(iwinIndex)
' The scan keeps the first set whose Windows collection contains this window and stops there. If
' no set contains it, windowsetInfo keeps whatever it held before the scan.
For iwsIndex = 0 To iWindowsetCount - 1
If lWsInfos(iwsIndex).windowSet.Windows.Contains(winInfo.oWindow) Then
windowsetInfo = lWsInfos(iwsIndex)
Exit For
End If
Next
' Lazy-condition pattern used throughout: while CFNotSet_X is True the condition has not been
' evaluated, so CustomCondition runs once, its result is stored in CF_X and the flag is cleared.
' Later blocks in this pass then reuse the stored value. Rule 1 (Screen radius multiplier) starts
' here.
If winInfo.CFNotSet_IsCasementProduct Then
winInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsCasementProduct = False
End If
bConditionResult = winInfo.CF_IsCasementProduct
' Each later test runs only while bConditionResult is still True, so the chain acts as a
' short-circuit AND. Conditions after the first failing one are never evaluated and stay uncached.
If bConditionResult Then
If winInfo.CFNotSet_IsLooseFrame Then
winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseFrame = False
End If
bConditionResult = winInfo.CF_IsLooseFrame
End If
If bConditionResult Then
If winInfo.CFNotSet_IsStandardRoundTop Then
winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsStandardRoundTop = False
End If
' This link in the chain needs the round-top condition to be False, so its result is negated.
bConditionResult = Not winInfo.CF_IsStandardRoundTop
End If
If bConditionResult Then
If winInfo.CFNotSet_IsStandardVinylSegHead Then
winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsStandardVinylSegHead = False
End If
bConditionResult = winInfo.CF_IsStandardVinylSegHead
End If
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
' This is the alternative chain of rule 1. It runs only when the first chain failed and repeats
' that chain with IsLooseScreen in place of IsLooseFrame. IsCasementProduct is already cached by
' now, so this block only reads the stored value.
If Not bConditionResult Then
If winInfo.CFNotSet_IsCasementProduct Then
winInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsCasementProduct = False
End If
bConditionResult = winInfo.CF_IsCasementProduct
If bConditionResult Then
If winInfo.CFNotSet_IsLooseScreen Then
winInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseScreen = False
End If
bConditionResult = winInfo.CF_IsLooseScreen
End If
If bConditionResult Then
If winInfo.CFNotSet_IsStandardRoundTop Then
winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsStandardRoundTop = False
End If
bConditionResult = Not winInfo.CF_IsStandardRoundTop
End If
If bConditionResult Then
If winInfo.CFNotSet_IsStandardVinylSegHead Then
winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsStandardVinylSegHead = False
End If
bConditionResult = winInfo.CF_IsStandardVinylSegHead
End If
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
End If
' Both chains of rule 1 end here. For example, a lookup factor of 1.15 and a current Screen of 200
' store 230, and the history entry records 230 with the "x" operator and the factor 1.15 as its
' operand.
If bConditionResult Then
sCurrLookupAnswer = winInfo.QV16_Unit_PricingLookupAnswer
sFamilyLookupAnswer = String.Empty
priceLookup3 = "Radius Multiplier - Vinyl CS"
' The pricing attribute is looked up by table name, the literal "0", the unit's pricing lookup
' answer, an empty family answer and the current price book.
dValue3 = DataAccess.LookupPricingAttr(priceLookup3, "0", sCurrLookupAnswer, sFamilyLookupAnswer, m_iPriceBookID)
dCurrVal = dValue3
dValue3 *= oPMC.GetPriceModValue("Screen")
oPMC.SetPriceModValue("Screen", dValue3)
AddPricingHistory("Screen", dValue3, iwinIndex, -1.0!, -1, -1.0!, "x", 85331, dCurrVal, False)
End If
' Rule 2 (frame-only Base Price multiplier) accepts any of four chains, and every one of them
' requires Is4500 to be False and IsVinyl to be True. The first chain also needs IsDoor and
' IsLooseFrame.
If winInfo.CFNotSet_Is4500 Then
winInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_Is4500 = False
End If
bConditionResult = Not winInfo.CF_Is4500
If bConditionResult Then
If winInfo.CFNotSet_IsDoor Then
winInfo.CF_IsDoor = CustomCondition("IsDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsDoor = False
End If
bConditionResult = winInfo.CF_IsDoor
End If
If bConditionResult Then
If winInfo.CFNotSet_IsLooseFrame Then
winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseFrame = False
End If
bConditionResult = winInfo.CF_IsLooseFrame
End If
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
If Not bConditionResult Then
' Because of AndAlso, IsVisible is called only when the stored answer is "No Glass". An answer to
' a glass question that is not visible does not satisfy the test.
bConditionResult = (winInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(winInfo.Q23_Glass_Glass))
If bConditionResult Then
If winInfo.CFNotSet_Is4500 Then
winInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_Is4500 = False
End If
bConditionResult = Not winInfo.CF_Is4500
End If
If bConditionResult Then
If winInfo.CFNotSet_IsSwingingDoorTransom Then
winInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsSwingingDoorTransom = False
End If
bConditionResult = winInfo.CF_IsSwingingDoorTransom
End If
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
End If
' The third chain of rule 2 matches the second one except that it uses IsSlidingDoorTransom
' instead of IsSwingingDoorTransom.
If Not bConditionResult Then
bConditionResult = (winInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(winInfo.Q23_Glass_Glass))
If bConditionResult Then
If winInfo.CFNotSet_Is4500 Then
winInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_Is4500 = False
End If
bConditionResult = Not winInfo.CF_Is4500
End If
If bConditionResult Then
If winInfo.CFNotSet_IsSlidingDoorTransom Then
winInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsSlidingDoorTransom = False
End If
bConditionResult = winInfo.CF_IsSlidingDoorTransom
End If
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
End If
' The fourth chain of rule 2 needs IsDoorTransom and IsLooseFrame, and it has no glass test.
If Not bConditionResult Then
If winInfo.CFNotSet_Is4500 Then
winInfo.CF_Is4500 = CustomCondition("Is4500", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_Is4500 = False
End If
bConditionResult = Not winInfo.CF_Is4500
If bConditionResult Then
If winInfo.CFNotSet_IsDoorTransom Then
winInfo.CF_IsDoorTransom = CustomCondition("IsDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsDoorTransom = False
End If
bConditionResult = winInfo.CF_IsDoorTransom
End If
If bConditionResult Then
If winInfo.CFNotSet_IsLooseFrame Then
winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseFrame = False
End If
bConditionResult = winInfo.CF_IsLooseFrame
End If
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
End If
' Base Price is multiplied by the frame-only factor. The history entry keeps the raw factor in
' dCurrVal and the new Base Price in dValue3.
If bConditionResult Then
sCurrLookupAnswer = winInfo.QV16_Unit_PricingLookupAnswer
sFamilyLookupAnswer = String.Empty
priceLookup3 = "Frame Only Multiplier - Vinyl SP\HP"
dValue3 = DataAccess.LookupPricingAttr(priceLookup3, "0", sCurrLookupAnswer, sFamilyLookupAnswer, m_iPriceBookID)
dCurrVal = dValue3
dValue3 *= oPMC.GetPriceModValue("Base Price")
oPMC.SetPriceModValue("Base Price", dValue3)
AddPricingHistory("Base Price", dValue3, iwinIndex, -1.0!, -1, -1.0!, "x", 85332, dCurrVal, False)
End If
' Rule 3 repeats rule 1's two chains, with IsLooseSash in place of IsLooseScreen in the second
' one, and it scales Base Price instead of Screen. Conditions that rule 1 already reached are read
' from cache.
If winInfo.CFNotSet_IsCasementProduct Then
winInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsCasementProduct = False
End If
bConditionResult = winInfo.CF_IsCasementProduct
If bConditionResult Then
If winInfo.CFNotSet_IsLooseFrame Then
winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseFrame = False
End If
bConditionResult = winInfo.CF_IsLooseFrame
End If
If bConditionResult Then
If winInfo.CFNotSet_IsStandardRoundTop Then
winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsStandardRoundTop = False
End If
bConditionResult = Not winInfo.CF_IsStandardRoundTop
End If
If bConditionResult Then
If winInfo.CFNotSet_IsStandardVinylSegHead Then
winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsStandardVinylSegHead = False
End If
bConditionResult = winInfo.CF_IsStandardVinylSegHead
End If
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
If Not bConditionResult Then
If winInfo.CFNotSet_IsCasementProduct Then
winInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsCasementProduct = False
End If
bConditionResult = winInfo.CF_IsCasementProduct
If bConditionResult Then
If winInfo.CFNotSet_IsLooseSash Then
winInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseSash = False
End If
bConditionResult = winInfo.CF_IsLooseSash
End If
If bConditionResult Then
If winInfo.CFNotSet_IsStandardRoundTop Then
winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsStandardRoundTop = False
End If
bConditionResult = Not winInfo.CF_IsStandardRoundTop
End If
If bConditionResult Then
If winInfo.CFNotSet_IsStandardVinylSegHead Then
winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsStandardVinylSegHead = False
End If
bConditionResult = winInfo.CF_IsStandardVinylSegHead
End If
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
End If
' Base Price holds whatever earlier blocks in this pass left there, so the factors compound. For
' example, 1000 scaled by 0.6 in rule 2 becomes 600, and a factor of 1.2 here then stores 720.
If bConditionResult Then
sCurrLookupAnswer = winInfo.QV16_Unit_PricingLookupAnswer
sFamilyLookupAnswer = String.Empty
priceLookup3 = "Radius Multiplier - Vinyl CS"
dValue3 = DataAccess.LookupPricingAttr(priceLookup3, "0", sCurrLookupAnswer, sFamilyLookupAnswer, m_iPriceBookID)
dCurrVal = dValue3
dValue3 *= oPMC.GetPriceModValue("Base Price")
oPMC.SetPriceModValue("Base Price", dValue3)
AddPricingHistory("Base Price", dValue3, iwinIndex, -1.0!, -1, -1.0!, "x", 85333, dCurrVal, False)
End If
' Rule 4 has a single chain: loose frame, single hung, not a standard round top, standard vinyl
' segment head, and vinyl. It applies the DH radius factor to Base Price.
If winInfo.CFNotSet_IsLooseFrame Then
winInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseFrame = False
End If
bConditionResult = winInfo.CF_IsLooseFrame
If bConditionResult Then
If winInfo.CFNotSet_IsSingleHung Then
winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsSingleHung = False
End If
bConditionResult = winInfo.CF_IsSingleHung
End If
If bConditionResult Then
If winInfo.CFNotSet_IsStandardRoundTop Then
winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsStandardRoundTop = False
End If
bConditionResult = Not winInfo.CF_IsStandardRoundTop
End If
If bConditionResult Then
If winInfo.CFNotSet_IsStandardVinylSegHead Then
winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsStandardVinylSegHead = False
End If
bConditionResult = winInfo.CF_IsStandardVinylSegHead
End If
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
If bConditionResult Then
sCurrLookupAnswer = winInfo.QV16_Unit_PricingLookupAnswer
sFamilyLookupAnswer = String.Empty
priceLookup3 = "Radius Multiplier - Vinyl DH"
dValue3 = DataAccess.LookupPricingAttr(priceLookup3, "0", sCurrLookupAnswer, sFamilyLookupAnswer, m_iPriceBookID)
dCurrVal = dValue3
dValue3 *= oPMC.GetPriceModValue("Base Price")
oPMC.SetPriceModValue("Base Price", dValue3)
AddPricingHistory("Base Price", dValue3, iwinIndex, -1.0!, -1, -1.0!, "x", 85334, dCurrVal, False)
End If
' Rule 5 applies only when the interior finish answer is "Interior Laminate" and that question is
' visible. The unit must also be vinyl, must not be a pocket replacement and must be a loose frame
' or sash.
bConditionResult = (winInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(winInfo.Q245_SpeciesFinishColor_InteriorFinish))
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
If bConditionResult Then
If winInfo.CFNotSet_KVWPocketReplacement Then
winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_KVWPocketReplacement = False
End If
bConditionResult = Not winInfo.CF_KVWPocketReplacement
End If
If bConditionResult Then
If winInfo.CFNotSet_IsLooseFrameOrSash Then
winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseFrameOrSash = False
End If
bConditionResult = winInfo.CF_IsLooseFrameOrSash
End If
' Interior Laminate is overwritten with the Base Price that remains after rules 2 to 4 have run.
' The "=" history entry logs the same value both as the result and as the operand.
If bConditionResult Then
dCurrVal = oPMC.GetPriceModValue("Base Price")
dValue3 = dCurrVal
oPMC.SetPriceModValue("Interior Laminate", dCurrVal)
AddPricingHistory("Interior Laminate", dCurrVal, iwinIndex, -1.0!, -1, -1.0!, "=", 85335, dValue3, False)
End If
' Rule 6 uses the same test as rule 5 but without the pocket-replacement check. A
' pocket-replacement unit that skipped the copy in rule 5 can therefore still receive the Screen
' addition here.
bConditionResult = (winInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso IsVisible(winInfo.Q245_SpeciesFinishColor_InteriorFinish))
If bConditionResult Then
If winInfo.CFNotSet_IsVinyl Then
winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsVinyl = False
End If
bConditionResult = winInfo.CF_IsVinyl
End If
If bConditionResult Then
If winInfo.CFNotSet_IsLooseFrameOrSash Then
winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseFrameOrSash = False
End If
bConditionResult = winInfo.CF_IsLooseFrameOrSash
End If
' The Screen value, already scaled by rule 1, is added to Interior Laminate. For example, a
' laminate of 720 and a Screen of 230 store 950, logged with "+" and the operand 230.
If bConditionResult Then
dCurrVal = oPMC.GetPriceModValue("Screen")
dValue3 = dCurrVal
dCurrVal += oPMC.GetPriceModValue("Interior Laminate")
oPMC.SetPriceModValue("Interior Laminate", dCurrVal)
AddPricingHistory("Interior Laminate", dCurrVal, iwinIndex, -1.0!, -1, -1.0!, "+", 85336, dValue3, False)
End If
' Rule 7 accepts three chains, keyed on iPType 11, 17 or 19 with iSeriesID 32. The first chain
' excludes the "Oversized" nominal size, and the other two require a rectangular shape. All three
' then need the unit to be neither a pocket replacement nor anything other than a loose frame or
' sash.
bConditionResult = (winInfo.iPType = 11 AndAlso winInfo.iSeriesID = 32 AndAlso winInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
If bConditionResult Then
If winInfo.CFNotSet_KVWPocketReplacement Then
winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_KVWPocketReplacement = False
End If
bConditionResult = Not winInfo.CF_KVWPocketReplacement
End If
If bConditionResult Then
If winInfo.CFNotSet_IsLooseFrameOrSash Then
winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseFrameOrSash = False
End If
bConditionResult = winInfo.CF_IsLooseFrameOrSash
End If
' This alternative is tried only when the iPType 11 chain failed. Conditions that chain already
' cached are reused here.
If Not bConditionResult Then
bConditionResult = (winInfo.iPType = 17 AndAlso winInfo.iShape = WindowTypes.Rectangular AndAlso winInfo.iSeriesID = 32)
If bConditionResult Then
If winInfo.CFNotSet_KVWPocketReplacement Then
winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_KVWPocketReplacement = False
End If
bConditionResult = Not winInfo.CF_KVWPocketReplacement
End If
If bConditionResult Then
If winInfo.CFNotSet_IsLooseFrameOrSash Then
winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseFrameOrSash = False
End If
bConditionResult = winInfo.CF_IsLooseFrameOrSash
End If
End If
If Not bConditionResult Then
bConditionResult = (winInfo.iPType = 19 AndAlso winInfo.iShape = WindowTypes.Rectangular AndAlso winInfo.iSeriesID = 32)
If bConditionResult Then
If winInfo.CFNotSet_KVWPocketReplacement Then
winInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_KVWPocketReplacement = False
End If
bConditionResult = Not winInfo.CF_KVWPocketReplacement
End If
If bConditionResult Then
If winInfo.CFNotSet_IsLooseFrameOrSash Then
winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
winInfo.CFNotSet_IsLooseFrameOrSash = False
End If
bConditionResult = winInfo.CF_IsLooseFrameOrSash
End If
End If
' Interior Laminate is scaled by the wood laminate factor, so the result depends on what rules 5
' and 6 left there earlier in this pass.
If bConditionResult Then
sCurrLookupAnswer = winInfo.QV16_Unit_PricingLookupAnswer
sFamilyLookupAnswer = String.Empty
priceLookup3 = "Wood Laminate - DH-DSL-TSL"
dValue3 = DataAccess.LookupPricingAttr(priceLookup3, "0", sCurrLookupAnswer, sFamilyLookupAnswer, m_iPriceBookID)
dCurrVal = dValue3
dValue3 *= oPMC.GetPriceModValue("Interior Laminate")
' Round is applied with a step of 1.0 and the Up direction before the value is stored. The history
' entry logs the rounded product, while dCurrVal still holds the raw lookup factor as the operand.
dValue3 = Round(dValue3, 1.0!, RoundingDirections.Up)
oPMC.SetPriceModValue("Interior Laminate", dValue3)
AddPricingHistory("Interior Laminate", dValue3, iwinIndex, -1.0!, -1, -1.0!, "x", 85337, dCurrVal, False)
End If
Next
End Sub
End Class
