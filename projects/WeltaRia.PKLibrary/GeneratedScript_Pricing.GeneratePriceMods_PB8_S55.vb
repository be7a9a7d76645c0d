' Adjusts each window's running "Base Price" price modifier through a fixed sequence of eight
' conditional steps that add to it, subtract from it or multiply it by values looked up in the
' price book selected by m_iPriceBookID. Each step tests a chain of questionnaire answers and
' named custom conditions. CustomCondition evaluates a condition the first time any chain reaches
' it, and the result is cached on the window's info object so later steps reuse it. Every step
' reads and rewrites the same Base Price value, so step order decides the result: the multiplier
' step scales whatever the two earlier add steps put in. Each change is recorded through
' AddPricingHistory with the looked-up amount and the new total.
Option Strict Off
Imports System.Math
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " WrapInfo class PB8"
    ''' <summary>
    ''' Prices windows 0 to iWindowCount - 1 one after another. m_lUnitPriceMods, lWinInfos and
    ''' lGaInfos must each have at least iWindowCount entries, and lWsInfos at least
    ''' iWindowsetCount, or the indexing throws. With iWindowCount of zero the loop body never runs
    ''' and no price changes. A window gets no Base Price change from a step when that step's chain
    ''' fails at any link.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S55(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, _
             ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, _
             ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        'Here starts the actual pricing....
        Dim winInfo As WindowInfo_PB8
        ' Set to Nothing only once, before the window loop. It is not reset per window, so when no
        ' window set contains the current window it keeps the set found for an earlier window.
        Dim wsInfo As WindowSetInfo_PB8 = Nothing
        Dim paMatKey As String
        ' Holds the running Base Price total right after each step's arithmetic. That total is
        ' written back to the container and passed to the pricing history.
        Dim paVal As Single
        ' Holds the raw amount a step looked up, before it is combined with the current total. It
        ' goes to AddPricingHistory so the record shows both the operand and the result.
        Dim dBasePrice As Single
        Dim gaInfo As GrilleAppInfo_PB8
        Dim paQuery As String
        Dim paSizeLk As String
        ' Gate for the current step. Each link in a chain runs only while the gate is still True,
        ' so once a test fails the remaining conditions in that chain are neither evaluated nor
        ' cached by that step.
        Dim blnAddModifier_ As Boolean

        ' Each iteration reads and writes only its own window's container and info object, found
        ' at index iWinNo in m_lUnitPriceMods and lWinInfos.
        For iWinNo As Integer = 0 To iWindowCount - 1

            ' This container is passed to every CustomCondition call for this window through
            ' CustomPricingConditionParam. It is also the object whose "Base Price" value every
            ' step reads and overwrites.
            Dim priceModList As PriceModContainer = m_lUnitPriceMods(iWinNo)
            winInfo = lWinInfos(iWinNo)
            gaInfo = lGaInfos(iWinNo)

            'This is the combined sash version....
            For wsNdx As Integer = 0 To iWindowsetCount - 1

                ' Windows are matched by Contains on each set's Windows collection. Exit For keeps
                ' the first matching set in lWsInfos order, and when iWindowsetCount is zero
                ' nothing is searched.
                If lWsInfos(wsNdx).windowSet.Windows.Contains(winInfo.oWindow) Then
                    wsInfo = lWsInfos(wsNdx)
                    Exit For
                End If


            Next wsNdx

            'Use Beige Add - DH-SH-SL for Beige - Latitude/Whisper
            blnAddModifier_ = winInfo.QV35_Unit_ModelAnswer <> "Replacement" AndAlso IsVisible(winInfo.Q35_Unit_Model)
            ' An answer counts only when its question is visible. A hidden model question
            ' therefore fails the step even when its stored answer is not "Replacement", and the
            ' exterior color must be exactly "Beige" with a visible question.
            blnAddModifier_ = blnAddModifier_ AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            ' Lazy-cache pattern used for every named condition: a True CFNotSet_ flag means the
            ' condition has not been evaluated for this window yet. The first chain that reaches
            ' it calls CustomCondition, stores the result in the matching CF_ field and clears the
            ' flag, so any later step reads the stored value without calling again.
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsSingleHung Then
                    winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHung = False
                End If
                ' The chain continues only for single-hung windows. In the next link the condition
                ' is negated, so a standard round top stops the step.
                blnAddModifier_ = winInfo.CF_IsSingleHung
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                ' Negated test: the chain survives only when IsStandardRoundTop is False.
                ' IsStandardVinylSegHead just below must then be True.
                blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardVinylSegHead Then
                    winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsLatitude Then
                    winInfo.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsLatitude = False
                End If
                blnAddModifier_ = winInfo.CF_IsLatitude
            End If
            ' Last link of the first Latitude chain: a window flagged IsLooseFrameOrSash gets no
            ' beige add. The negation means a True result fails the step.
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If blnAddModifier_ Then
                ' The lookup is keyed by the nominal size answer as the query and by iPType
                ' converted to text as the size key. "0" is passed as the second argument, so the
                ' amount depends on those two keys and the price book.
                paQuery = winInfo.QV17_Unit_NominalSizeAnswer
                paSizeLk = CStr(winInfo.iPType)
                paMatKey = "Beige Vinyl Add - Latitude DH-SH-SL"
                paVal = DataAccess.LookupPricingAttr(paMatKey, "0", paQuery, paSizeLk, m_iPriceBookID)
                dBasePrice = paVal
                ' Additive step, for example: with a current Base Price of 250 and a looked-up add
                ' of 18, the total becomes 268. That 268 is stored back, and 18 stays in
                ' dBasePrice for the history record.
                paVal = paVal + priceModList.GetPriceModValue("Base Price")
                priceModList.SetPriceModValue("Base Price", paVal)
                ' Records the new total 268 with the window index, the operator symbol "+", this
                ' step's own constant and the raw amount from dBasePrice. Each of the eight steps
                ' passes a different constant, running from 86865 to 86872 in step order.
                AddPricingHistory("Base Price", paVal, iWinNo, -1, CType(-1, SubUnitTypes), -1, "+", 86865, dBasePrice, False)
            End If

            'Use Beige Add - DH-SH-SL for Beige - Windquest Impact
            blnAddModifier_ = winInfo.QV35_Unit_ModelAnswer <> "Replacement" AndAlso IsVisible(winInfo.Q35_Unit_Model)
            ' Second beige add, for Windquest impact units. It uses the same answer gate as the
            ' first step, so the model and color results match, and IsSingleHung,
            ' IsStandardRoundTop and IsStandardVinylSegHead come from the cache if the first step
            ' already reached them.
            blnAddModifier_ = blnAddModifier_ AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsSingleHung Then
                    winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHung = False
                End If
                blnAddModifier_ = winInfo.CF_IsSingleHung
            End If
            If blnAddModifier_ Then
                ' Here IsImpact must be True. The third add step and the last beige subtraction
                ' use the negated form instead, so a window can pass only one of the two Windquest
                ' chains.
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                blnAddModifier_ = winInfo.CF_IsImpact
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardVinylSegHead Then
                    winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsWindquest Then
                    winInfo.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsWindquest = False
                End If
                blnAddModifier_ = winInfo.CF_IsWindquest
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If blnAddModifier_ Then
                ' Same size keys as the Latitude add, but a different material key, so the impact
                ' add comes from its own price rows.
                paQuery = winInfo.QV17_Unit_NominalSizeAnswer
                paSizeLk = CStr(winInfo.iPType)
                paMatKey = "Beige Vinyl Add - Windquest Impact DH-SH-SL"
                paVal = DataAccess.LookupPricingAttr(paMatKey, "0", paQuery, paSizeLk, m_iPriceBookID)
                dBasePrice = paVal
                paVal = paVal + priceModList.GetPriceModValue("Base Price")
                priceModList.SetPriceModValue("Base Price", paVal)
                ' Logged as "+" with constant 86866. The new total already includes any Latitude
                ' add made just above.
                AddPricingHistory("Base Price", paVal, iWinNo, -1, CType(-1, SubUnitTypes), -1, "+", 86866, dBasePrice, False)
            End If

            ' Radius multiplier step. It has no questionnaire gate, so IsCompleteUnit is evaluated
            ' here for every window that has not cached it yet. The step then tries four
            ' alternative chains in turn, and any one that ends True applies the multiplier.
            If winInfo.CFNotSet_IsCompleteUnit Then
                winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                winInfo.CFNotSet_IsCompleteUnit = False
            End If
            ' First alternative: complete unit, single hung, not a standard round top, standard
            ' vinyl segment head, and vinyl.
            blnAddModifier_ = winInfo.CF_IsCompleteUnit
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsSingleHung Then
                    winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHung = False
                End If
                blnAddModifier_ = winInfo.CF_IsSingleHung
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardVinylSegHead Then
                    winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                blnAddModifier_ = winInfo.CF_IsVinyl
            End If
            ' Second alternative, tried only when the first failed. IsCompleteUnit was already
            ' cached by the first alternative, so its test here only reads the stored value. This
            ' chain requires a complete unit that is not custom sized and is a single-hung studio.
            If Not blnAddModifier_ Then
                If winInfo.CFNotSet_IsCompleteUnit Then
                    winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsCompleteUnit = False
                End If
                blnAddModifier_ = winInfo.CF_IsCompleteUnit
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsCustomSizeUnit Then
                        winInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' Negated: custom-size units are excluded from this alternative and from the
                    ' two casement alternatives below.
                    blnAddModifier_ = Not winInfo.CF_IsCustomSizeUnit
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsSingleHungStudio Then
                        winInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    blnAddModifier_ = winInfo.CF_IsSingleHungStudio
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsStandardVinylSegHead Then
                        winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardVinylSegHead = False
                    End If
                    blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    blnAddModifier_ = winInfo.CF_IsVinyl
                End If
            End If
            ' Third alternative, for casement, awning or picture units. It starts from
            ' IsCasementAwningPicture, then requires a complete, non-custom-size unit with the
            ' same round-top, segment-head and vinyl tests as the others.
            If Not blnAddModifier_ Then
                If winInfo.CFNotSet_IsCasementAwningPicture Then
                    winInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                blnAddModifier_ = winInfo.CF_IsCasementAwningPicture
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsCompleteUnit Then
                        winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    blnAddModifier_ = winInfo.CF_IsCompleteUnit
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsCustomSizeUnit Then
                        winInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    blnAddModifier_ = Not winInfo.CF_IsCustomSizeUnit
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsStandardVinylSegHead Then
                        winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardVinylSegHead = False
                    End If
                    blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    blnAddModifier_ = winInfo.CF_IsVinyl
                End If
            End If
            ' Fourth alternative, identical to the third except that it starts from
            ' IsCasementAwningTransom. If it also fails, blnAddModifier_ stays False and the
            ' multiplier is skipped.
            If Not blnAddModifier_ Then
                If winInfo.CFNotSet_IsCasementAwningTransom Then
                    winInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                blnAddModifier_ = winInfo.CF_IsCasementAwningTransom
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsCompleteUnit Then
                        winInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    blnAddModifier_ = winInfo.CF_IsCompleteUnit
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsCustomSizeUnit Then
                        winInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    blnAddModifier_ = Not winInfo.CF_IsCustomSizeUnit
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsStandardRoundTop Then
                        winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsStandardVinylSegHead Then
                        winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsStandardVinylSegHead = False
                    End If
                    blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
                End If
                If blnAddModifier_ Then
                    If winInfo.CFNotSet_IsVinyl Then
                        winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                        winInfo.CFNotSet_IsVinyl = False
                    End If
                    blnAddModifier_ = winInfo.CF_IsVinyl
                End If
            End If
            If blnAddModifier_ Then
                ' Unlike the add steps, this lookup is keyed by the pricing lookup answer, with an
                ' empty size key. The result is used as a factor, not an amount.
                paQuery = winInfo.QV16_Unit_PricingLookupAnswer
                paSizeLk = String.Empty
                paMatKey = "Radius Multiplier - Vinyl DH"
                paVal = DataAccess.LookupPricingAttr(paMatKey, "0", paQuery, paSizeLk, m_iPriceBookID)
                dBasePrice = paVal
                ' Multiplicative step, for example: a total of 268 after the Latitude add, times a
                ' factor of 1.25, gives 335. Both the base price and any beige adds made earlier
                ' in this call are scaled, because the factor applies to the whole current total.
                paVal = paVal * priceModList.GetPriceModValue("Base Price")
                priceModList.SetPriceModValue("Base Price", paVal)
                ' Logged with the operator "x" and constant 86867. dBasePrice carries the factor,
                ' not an amount.
                AddPricingHistory("Base Price", paVal, iWinNo, -1, CType(-1, SubUnitTypes), -1, "x", 86867, dBasePrice, False)
            End If

            'Use Beige - DH-SH-SL for Beige Windquest Non Impact
            blnAddModifier_ = winInfo.QV35_Unit_ModelAnswer <> "Replacement" AndAlso IsVisible(winInfo.Q35_Unit_Model)
            ' Third beige add, for Windquest non-impact units. It uses the same answer gate and
            ' cached conditions as the first two steps.
            blnAddModifier_ = blnAddModifier_ AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsSingleHung Then
                    winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHung = False
                End If
                blnAddModifier_ = winInfo.CF_IsSingleHung
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                ' Negated IsImpact: only non-impact Windquest windows pass, the opposite of the
                ' impact chains in the second and sixth steps.
                blnAddModifier_ = Not winInfo.CF_IsImpact
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardVinylSegHead Then
                    winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsWindquest Then
                    winInfo.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsWindquest = False
                End If
                blnAddModifier_ = winInfo.CF_IsWindquest
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If blnAddModifier_ Then
                paQuery = winInfo.QV17_Unit_NominalSizeAnswer
                paSizeLk = CStr(winInfo.iPType)
                paMatKey = "Beige Vinyl Add - Windquest Non Impact DH-SH-SL"
                paVal = DataAccess.LookupPricingAttr(paMatKey, "0", paQuery, paSizeLk, m_iPriceBookID)
                dBasePrice = paVal
                ' This add comes after the multiplier, so it is not scaled. A total of 300 with an
                ' add of 12 becomes 312.
                paVal = paVal + priceModList.GetPriceModValue("Base Price")
                priceModList.SetPriceModValue("Base Price", paVal)
                AddPricingHistory("Base Price", paVal, iWinNo, -1, CType(-1, SubUnitTypes), -1, "+", 86868, dBasePrice, False)
            End If

            'Use Beige - DH-SH-SL for Beige - Latitude/Whisper
            blnAddModifier_ = winInfo.QV35_Unit_ModelAnswer <> "Replacement" AndAlso IsVisible(winInfo.Q35_Unit_Model)
            ' The chain here is link for link the same as the first step's. Every condition it
            ' reaches is already cached, so it passes exactly when the first step passed, and then
            ' subtracts the same material key.
            blnAddModifier_ = blnAddModifier_ AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsSingleHung Then
                    winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHung = False
                End If
                blnAddModifier_ = winInfo.CF_IsSingleHung
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardVinylSegHead Then
                    winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsLatitude Then
                    winInfo.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsLatitude = False
                End If
                blnAddModifier_ = winInfo.CF_IsLatitude
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If blnAddModifier_ Then
                paQuery = winInfo.QV17_Unit_NominalSizeAnswer
                paSizeLk = CStr(winInfo.iPType)
                paMatKey = "Beige Vinyl Add - Latitude DH-SH-SL"
                paVal = DataAccess.LookupPricingAttr(paMatKey, "0", paQuery, paSizeLk, m_iPriceBookID)
                dBasePrice = paVal
                ' Operand order matters: the looked-up amount is taken from the current total.
                ' Example: 250 + 18 = 268, times 1.25 = 335, minus 18 = 317. That is 4.5 more than
                ' 250 × 1.25 = 312.5, so only the scaled part of the earlier add remains. Without
                ' the multiplier the add and subtract give back 250, apart from Single rounding.
                paVal = priceModList.GetPriceModValue("Base Price") - paVal
                priceModList.SetPriceModValue("Base Price", paVal)
                ' Logged with the operator "-" and constant 86869. dBasePrice holds the subtracted
                ' amount, not the resulting total.
                AddPricingHistory("Base Price", paVal, iWinNo, -1, CType(-1, SubUnitTypes), -1, "-", 86869, dBasePrice, False)
            End If

            'Use Beige - DH-SH-SL for Beige - Windquest Impact
            blnAddModifier_ = winInfo.QV35_Unit_ModelAnswer <> "Replacement" AndAlso IsVisible(winInfo.Q35_Unit_Model)
            ' Mirrors the second step's chain link for link, so the result comes from the cache
            ' and matches it. The impact add made before the multiplier is removed again after it.
            blnAddModifier_ = blnAddModifier_ AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsSingleHung Then
                    winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHung = False
                End If
                blnAddModifier_ = winInfo.CF_IsSingleHung
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                blnAddModifier_ = winInfo.CF_IsImpact
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardVinylSegHead Then
                    winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsWindquest Then
                    winInfo.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsWindquest = False
                End If
                blnAddModifier_ = winInfo.CF_IsWindquest
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If blnAddModifier_ Then
                paQuery = winInfo.QV17_Unit_NominalSizeAnswer
                paSizeLk = CStr(winInfo.iPType)
                paMatKey = "Beige Vinyl Add - Windquest Impact DH-SH-SL"
                paVal = DataAccess.LookupPricingAttr(paMatKey, "0", paQuery, paSizeLk, m_iPriceBookID)
                dBasePrice = paVal
                ' Same arithmetic as the Latitude subtraction. Example: 250 + 30 = 280, times 1.2
                ' = 336, minus 30 = 306, leaving the 6 by which the multiplier scaled the add.
                paVal = priceModList.GetPriceModValue("Base Price") - paVal
                priceModList.SetPriceModValue("Base Price", paVal)
                AddPricingHistory("Base Price", paVal, iWinNo, -1, CType(-1, SubUnitTypes), -1, "-", 86870, dBasePrice, False)
            End If

            'Use Beige - DH-SH-SL for Beige - Windquest Non Impact
            blnAddModifier_ = winInfo.QV35_Unit_ModelAnswer <> "Replacement" AndAlso IsVisible(winInfo.Q35_Unit_Model)
            ' Mirrors the third add step's non-impact chain. Both steps run after the multiplier,
            ' so when the repeated lookup returns the same amount the add and this subtraction
            ' cancel, apart from Single rounding.
            blnAddModifier_ = blnAddModifier_ AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsSingleHung Then
                    winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHung = False
                End If
                blnAddModifier_ = winInfo.CF_IsSingleHung
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsImpact
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardVinylSegHead Then
                    winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsWindquest Then
                    winInfo.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsWindquest = False
                End If
                blnAddModifier_ = winInfo.CF_IsWindquest
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If blnAddModifier_ Then
                paQuery = winInfo.QV17_Unit_NominalSizeAnswer
                paSizeLk = CStr(winInfo.iPType)
                paMatKey = "Beige Vinyl Add - Windquest Non Impact DH-SH-SL"
                paVal = DataAccess.LookupPricingAttr(paMatKey, "0", paQuery, paSizeLk, m_iPriceBookID)
                dBasePrice = paVal
                ' Example: 312 - 12 = 300, the total from before the third step's add.
                paVal = priceModList.GetPriceModValue("Base Price") - paVal
                priceModList.SetPriceModValue("Base Price", paVal)
                AddPricingHistory("Base Price", paVal, iWinNo, -1, CType(-1, SubUnitTypes), -1, "-", 86871, dBasePrice, False)
            End If

            ' Insulated-glass deduction. The glass answer must be exactly "Insulated" on a visible
            ' question, and the chain then repeats the Latitude tests, with an extra IsVinyl link
            ' at its head.
            blnAddModifier_ = winInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(winInfo.Q23_Glass_Glass)
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsVinyl Then
                    winInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsVinyl = False
                End If
                blnAddModifier_ = winInfo.CF_IsVinyl
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsSingleHung Then
                    winInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsSingleHung = False
                End If
                blnAddModifier_ = winInfo.CF_IsSingleHung
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                blnAddModifier_ = Not winInfo.CF_IsStandardRoundTop
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsStandardVinylSegHead Then
                    winInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                blnAddModifier_ = winInfo.CF_IsStandardVinylSegHead
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsLatitude Then
                    winInfo.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsLatitude = False
                End If
                blnAddModifier_ = winInfo.CF_IsLatitude
            End If
            If blnAddModifier_ Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(priceModList, m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Negated, as in the Latitude beige chains: a loose frame or sash gets no
                ' deduction.
                blnAddModifier_ = Not winInfo.CF_IsLooseFrameOrSash
            End If
            If blnAddModifier_ Then
                'Use the new pricing mechanism here.
                paVal = DimensionalLookup(priceModList.ContainingUnit, Nothing, DimensionSets.AreaAndPerimeter, False, Data.RoundFirst.None, "LatitudeSHInsDeduct", 0)
                dBasePrice = paVal
                ' Subtracted from the total after every earlier step, including the multiplier, so
                ' this deduction is never scaled. A total of 317 with a deduction of 9 becomes
                ' 308.
                paVal = priceModList.GetPriceModValue("Base Price") - paVal
                priceModList.SetPriceModValue("Base Price", paVal)
                ' Last history record for the window, with the operator "-" and constant 86872.
                ' The loop then moves on to the next window's own container and info object.
                AddPricingHistory("Base Price", paVal, iWinNo, -1, CType(-1, SubUnitTypes), -1, "-", 86872, dBasePrice, False)
            End If

        Next iWinNo
    End Sub
#End Region


End Class
