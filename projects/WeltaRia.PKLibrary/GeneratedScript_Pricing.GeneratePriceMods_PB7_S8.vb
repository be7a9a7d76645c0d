' Sets bow and bay price modifiers for one wrapping. Each modifier is guarded by condition chains
' that set bCalcThis, and when a chain holds, a value is written into the shared m_CommonPriceMods
' and logged through AddPricingHistory. Where a modifier has several alternative chains, each
' later chain runs only while bCalcThis is still False, so the chains act as an OR of AND tests.
' Custom conditions are evaluated lazily through CustomCondition and cached on wrapProps in paired
' CF_ and CFNotSet_ members, so within this method each one is requested at most once however
' often it is tested. The Head\Seat Board Finish section writes its modifier and then reads it
' back to scale it, so those two steps must keep their order.
Imports System
Imports System.Math
Imports WeltaRia.VSAPKLibrary
Imports Microsoft.VisualBasic
Imports ZALDETIA.Interface.ServiceInterface
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.PK35

Partial Public Class GeneratedScript_Pricing
Inherits NonCS_Pricing
    ''' <summary>
    ''' Element 0 of lWinInfos, lGaInfos and lWsInfos is indexed unconditionally, so each must hold
    ''' at least one element or the call throws before any modifier is written. Modifiers are
    ''' handled in a fixed order: Head\Seat Board Finish, Insulated Platform, Bow\Bay Brackets,
    ''' Cable Support, Bow Base Price, and Bow\Bay Base Charge. When every chain for a modifier
    ''' fails, that modifier is not written and keeps whatever value m_CommonPriceMods already held.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S8(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())
        ' Operand recorded in each history entry: the assigned value for "=" entries, and the
        ' multiplier for the single "x" entry.
        Dim setVal As Single
        ' Working value for whichever modifier is being computed; it is reused across sections,
        ' and each section assigns it before reading it.
        Dim dX1 As Single
        Dim wsinfo As WindowSetInfo_PB7 = Nothing
        Dim w As WindowInfo_PB7
        ' Only the first window is used; its answers feed the finish test and the two table
        ' lookups further down.
        w = lWinInfos(0)
        Dim ga As GrilleAppInfo_PB7
        ga = lGaInfos(0)
        wsinfo = lWsInfos(0)
        ' Result of the current condition chain. Each modifier section starts by assigning it
        ' afresh, either from a question test or from a cached condition, so no result carries
        ' over from one modifier to the next.
        Dim bCalcThis As Boolean
        ' Head\Seat Board Finish, first alternative: the finish answer must be anything other than
        ' "Unfinished", and its question must be visible. Because AndAlso short-circuits,
        ' IsVisible is only called when the answer test passes.
        If w.QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer <> "Unfinished" AndAlso IsVisible(w.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish) Then
            bCalcThis = True
        Else
            bCalcThis = False
        End If
        ' The board answer must differ from "No Head Board, No Seat Board". A False from the step
        ' above skips this test entirely.
        If bCalcThis AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "No Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard) Then
            bCalcThis = True
        Else
            bCalcThis = False
        End If
        ' A second exclusion on the same answer, so both "No Head Board, No Seat Board" and "Walk
        ' Out" disqualify the finish charge.
        If bCalcThis AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "Walk Out" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard) Then
            bCalcThis = True
        Else
            bCalcThis = False
        End If
        If bCalcThis Then
            ' Lazy cache: CustomCondition runs only while the CFNotSet flag is True. Its result is
            ' stored in CF_IsVinyl and the flag is cleared, so every later IsVinyl test in this
            ' method reads the stored Boolean instead of calling again.
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bCalcThis = wrapProps.CF_IsVinyl
        End If
        ' In this alternative the shape test is casement bay. The three alternatives below repeat
        ' the same finish, board and vinyl tests, with casement bow, double hung bay and single
        ' hung bay in its place.
        If bCalcThis Then
            If wrapProps.CFNotSet_IsCasementBay Then
                wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsCasementBay = False
            End If
            bCalcThis = wrapProps.CF_IsCasementBay
        End If
        ' Component parts is tested last and negated. Because every alternative ends this way, a
        ' wrap for which IsComponentParts is True gets no finish charge.
        If bCalcThis Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCalcThis = Not wrapProps.CF_IsComponentParts
        End If
        ' Second alternative, tried only when the first failed. The finish, board and vinyl tests
        ' are identical to the first alternative, so the rule amounts to: finish, board and vinyl
        ' hold, at least one of the four shapes holds, and the wrap is not component parts.
        If Not bCalcThis Then
            If w.QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer <> "Unfinished" AndAlso IsVisible(w.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "No Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "Walk Out" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bCalcThis = wrapProps.CF_IsVinyl
            End If
            ' Casement bow is the only test that differs from the first alternative.
            If bCalcThis Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                bCalcThis = wrapProps.CF_IsCasementBow
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCalcThis = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Third alternative; double hung bay is the differing shape.
        If Not bCalcThis Then
            If w.QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer <> "Unfinished" AndAlso IsVisible(w.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "No Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "Walk Out" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bCalcThis = wrapProps.CF_IsVinyl
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bCalcThis = wrapProps.CF_IsDoubleHungBay
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCalcThis = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Fourth alternative, with single hung bay. If this one also fails, bCalcThis stays False
        ' and no finish modifier is written.
        If Not bCalcThis Then
            If w.QV12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinishAnswer <> "Unfinished" AndAlso IsVisible(w.Q12_SpeciesFinishColor_ExtensionJambHeadandorSeatBoardFinish) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "No Head Board, No Seat Board" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis AndAlso wrapProps.QV9_CasingJambsTrim_HeadandSeatBoardAnswer <> "Walk Out" AndAlso IsVisible(wrapProps.Q9_CasingJambsTrim_HeadandSeatBoard) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bCalcThis = wrapProps.CF_IsVinyl
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bCalcThis = wrapProps.CF_IsSingleHungBay
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCalcThis = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Two steps on the same modifier: the custom base price is assigned first, then it is read
        ' back and scaled.
        If bCalcThis Then
            ' The param object is built from m_CommonPriceMods and the price book id, like every
            ' other CustomValue and CustomCondition call here.
            dX1 = CustomValue("ReturnHeadSeatPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            setVal = dX1

            m_CommonPriceMods.SetPriceModValue("Head\Seat Board Finish", dX1)

            ' Logged with "=", so the value and setVal are equal. Each history call in this method
            ' passes its own distinct number.
            AddPricingHistory("Head\Seat Board Finish", dX1, , , , , "=", 85661, setVal, False)
            ' dX1 is reset and built up as 0 + 0.4, so that setVal can capture the multiplier
            ' alone for the "x" history entry.
            dX1 = 0
            dX1 = dX1 + 0.4
            setVal = dX1
            ' Reads back the value stored by the earlier SetPriceModValue. If this read ran before
            ' that store, the multiplier would apply to whatever the modifier held previously.
            dX1 = dX1 * m_CommonPriceMods.GetPriceModValue("Head\Seat Board Finish")
            ' Example: a custom price of 125 gives 125 * 0.4 = 50, and 37.37 gives 14.948 before
            ' it passes through Round with 0.1 and TO_NEAREST.
            dX1 = Round(dX1, 0.1, RoundingDirections.TO_NEAREST)

            ' Overwrites the base amount, so after this section the modifier holds the scaled
            ' figure rather than the custom price.
            m_CommonPriceMods.SetPriceModValue("Head\Seat Board Finish", dX1)

            ' Logged with operator "x" and setVal 0.4, so the history shows the multiplier while
            ' the value argument shows the product.
            AddPricingHistory("Head\Seat Board Finish", dX1, , , , , "x", 85662, setVal, False)
        End If
        ' Insulated Platform follows the same four-shape OR pattern. It is gated on the platform
        ' answer being exactly "Yes" with its question visible, has no vinyl test, and still
        ' excludes component parts.
        If wrapProps.QV13_CasingJambsTrim_InsulatedPlatformAnswer = "Yes" AndAlso IsVisible(wrapProps.Q13_CasingJambsTrim_InsulatedPlatform) Then
            bCalcThis = True
        Else
            bCalcThis = False
        End If
        If bCalcThis Then
            If wrapProps.CFNotSet_IsCasementBay Then
                wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsCasementBay = False
            End If
            bCalcThis = wrapProps.CF_IsCasementBay
        End If
        If bCalcThis Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCalcThis = Not wrapProps.CF_IsComponentParts
        End If
        ' Casement bow alternative. The platform answer is retested, but it gives the same result
        ' as in the first alternative.
        If Not bCalcThis Then
            If wrapProps.QV13_CasingJambsTrim_InsulatedPlatformAnswer = "Yes" AndAlso IsVisible(wrapProps.Q13_CasingJambsTrim_InsulatedPlatform) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                bCalcThis = wrapProps.CF_IsCasementBow
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCalcThis = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Double hung bay alternative.
        If Not bCalcThis Then
            If wrapProps.QV13_CasingJambsTrim_InsulatedPlatformAnswer = "Yes" AndAlso IsVisible(wrapProps.Q13_CasingJambsTrim_InsulatedPlatform) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bCalcThis = wrapProps.CF_IsDoubleHungBay
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCalcThis = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Single hung bay alternative; if this fails, the platform modifier is left untouched.
        If Not bCalcThis Then
            If wrapProps.QV13_CasingJambsTrim_InsulatedPlatformAnswer = "Yes" AndAlso IsVisible(wrapProps.Q13_CasingJambsTrim_InsulatedPlatform) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bCalcThis = wrapProps.CF_IsSingleHungBay
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCalcThis = Not wrapProps.CF_IsComponentParts
            End If
        End If
        If bCalcThis Then
            ' The base value is the named custom value, assigned without any scaling.
            dX1 = CustomValue("ReturnInsulatedPlatformPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            setVal = dX1

            m_CommonPriceMods.SetPriceModValue("Insulated Platform", dX1)

            AddPricingHistory("Insulated Platform", dX1, , , , , "=", 85663, setVal, False)
        End If
        ' Bow\Bay Brackets: the support brackets answer must be "Yes" with its question visible,
        ' plus one of the four shapes. This section has no vinyl or component-parts test, so
        ' component-part wraps can still receive this charge.
        If wrapProps.QV14_CasingJambsTrim_SupportBracketsAnswer = "Yes" AndAlso IsVisible(wrapProps.Q14_CasingJambsTrim_SupportBrackets) Then
            bCalcThis = True
        Else
            bCalcThis = False
        End If
        If bCalcThis Then
            If wrapProps.CFNotSet_IsCasementBay Then
                wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsCasementBay = False
            End If
            bCalcThis = wrapProps.CF_IsCasementBay
        End If
        ' Casement bow alternative.
        If Not bCalcThis Then
            If wrapProps.QV14_CasingJambsTrim_SupportBracketsAnswer = "Yes" AndAlso IsVisible(wrapProps.Q14_CasingJambsTrim_SupportBrackets) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                bCalcThis = wrapProps.CF_IsCasementBow
            End If
        End If
        ' Double hung bay alternative.
        If Not bCalcThis Then
            If wrapProps.QV14_CasingJambsTrim_SupportBracketsAnswer = "Yes" AndAlso IsVisible(wrapProps.Q14_CasingJambsTrim_SupportBrackets) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bCalcThis = wrapProps.CF_IsDoubleHungBay
            End If
        End If
        ' Single hung bay alternative.
        If Not bCalcThis Then
            If wrapProps.QV14_CasingJambsTrim_SupportBracketsAnswer = "Yes" AndAlso IsVisible(wrapProps.Q14_CasingJambsTrim_SupportBrackets) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bCalcThis = wrapProps.CF_IsSingleHungBay
            End If
        End If
        If bCalcThis Then
            ' Assigned directly from the named custom value and logged as "=".
            dX1 = CustomValue("ReturnBowBayBracketPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            setVal = dX1

            m_CommonPriceMods.SetPriceModValue("Bow\Bay Brackets", dX1)

            AddPricingHistory("Bow\Bay Brackets", dX1, , , , , "=", 85664, setVal, False)
        End If
        ' Cable Support: the cable support answer must be "Yes" and visible, the wrap must be
        ' vinyl, and one of the four shapes must hold. This section has no component-parts test.
        If wrapProps.QV15_CasingJambsTrim_CableSupportAnswer = "Yes" AndAlso IsVisible(wrapProps.Q15_CasingJambsTrim_CableSupport) Then
            bCalcThis = True
        Else
            bCalcThis = False
        End If
        If bCalcThis Then
            ' IsVinyl may already be cached by an earlier section. In that case the flag is False
            ' and only CF_IsVinyl is read.
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bCalcThis = wrapProps.CF_IsVinyl
        End If
        If bCalcThis Then
            If wrapProps.CFNotSet_IsCasementBay Then
                wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsCasementBay = False
            End If
            bCalcThis = wrapProps.CF_IsCasementBay
        End If
        ' Casement bow alternative; vinyl is retested but comes from the cache.
        If Not bCalcThis Then
            If wrapProps.QV15_CasingJambsTrim_CableSupportAnswer = "Yes" AndAlso IsVisible(wrapProps.Q15_CasingJambsTrim_CableSupport) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bCalcThis = wrapProps.CF_IsVinyl
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                bCalcThis = wrapProps.CF_IsCasementBow
            End If
        End If
        ' Double hung bay alternative.
        If Not bCalcThis Then
            If wrapProps.QV15_CasingJambsTrim_CableSupportAnswer = "Yes" AndAlso IsVisible(wrapProps.Q15_CasingJambsTrim_CableSupport) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bCalcThis = wrapProps.CF_IsVinyl
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bCalcThis = wrapProps.CF_IsDoubleHungBay
            End If
        End If
        ' Single hung bay alternative.
        If Not bCalcThis Then
            If wrapProps.QV15_CasingJambsTrim_CableSupportAnswer = "Yes" AndAlso IsVisible(wrapProps.Q15_CasingJambsTrim_CableSupport) Then
                bCalcThis = True
            Else
                bCalcThis = False
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsVinyl Then
                    wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsVinyl = False
                End If
                bCalcThis = wrapProps.CF_IsVinyl
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bCalcThis = wrapProps.CF_IsSingleHungBay
            End If
        End If
        ' This price comes from a table lookup instead of a custom value.
        If bCalcThis Then
            Dim vSize As String
            ' The size key is the first window's pricing lookup answer.
            vSize = w.QV16_Unit_PricingLookupAnswer

            Dim strColor As String
            strColor = String.Empty

            Dim strFilter As String
            strFilter = "Bow\Bay Cable Support - vinyl"
            ' Passes the fixed filter text, "0", the size key, an empty color and the price book.
            ' The result is stored and logged unchanged.
            dX1 = DataAccess.LookupPricingAttr(strFilter, "0", vSize, strColor, m_iPriceBookID)

            setVal = dX1

            m_CommonPriceMods.SetPriceModValue("Cable Support", dX1)

            AddPricingHistory("Cable Support", dX1, , , , , "=", 85665, setVal, False)
        End If
        ' Bow Base Price, non-formula path: the wrap must not be vinyl, must be a standard size
        ' bow, must not be component parts, and UseFormulaBasedPricing must be False. Unlike the
        ' sections above, this chain begins with a cached condition rather than a question answer
        ' and has no alternatives.
        If wrapProps.CFNotSet_IsVinyl Then
            wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsVinyl = False
        End If
        bCalcThis = Not wrapProps.CF_IsVinyl
        If bCalcThis Then
            If wrapProps.CFNotSet_IsStandardSizeBow Then
                wrapProps.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBow = False
            End If
            bCalcThis = wrapProps.CF_IsStandardSizeBow
        End If
        If bCalcThis Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCalcThis = Not wrapProps.CF_IsComponentParts
        End If
        If bCalcThis Then
            If wrapProps.CFNotSet_UseFormulaBasedPricing Then
                wrapProps.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_UseFormulaBasedPricing = False
            End If
            ' Negated here but not in the next section. When the three leading conditions hold,
            ' exactly one of the two Bow Base Price sections writes; when any of them fails,
            ' neither writes.
            bCalcThis = Not wrapProps.CF_UseFormulaBasedPricing
        End If
        If bCalcThis Then
            dX1 = CustomValue("ReturnStandardBowPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            setVal = dX1

            m_CommonPriceMods.SetPriceModValue("Bow Base Price", dX1)

            ' Logged as "=" under the same key that the formula path uses, with a different
            ' history number.
            AddPricingHistory("Bow Base Price", dX1, , , , , "=", 85632, setVal, False)
        End If
        ' Formula path. It repeats the same leading tests in the same order, so it follows the
        ' same short-circuit path as the section above, and every condition it reaches is already
        ' cached.
        If wrapProps.CFNotSet_IsVinyl Then
            wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsVinyl = False
        End If
        bCalcThis = Not wrapProps.CF_IsVinyl
        If bCalcThis Then
            If wrapProps.CFNotSet_IsStandardSizeBow Then
                wrapProps.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBow = False
            End If
            bCalcThis = wrapProps.CF_IsStandardSizeBow
        End If
        If bCalcThis Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCalcThis = Not wrapProps.CF_IsComponentParts
        End If
        If bCalcThis Then
            If wrapProps.CFNotSet_UseFormulaBasedPricing Then
                wrapProps.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_UseFormulaBasedPricing = False
            End If
            ' Not negated here, which is what makes this path the complement of the one above.
            bCalcThis = wrapProps.CF_UseFormulaBasedPricing
        End If
        If bCalcThis Then
            ' Writes the same "Bow Base Price" key from the formula-based custom value.
            dX1 = CustomValue("ReturnStandardBowBayBasePriceByFormula", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            setVal = dX1

            m_CommonPriceMods.SetPriceModValue("Bow Base Price", dX1)

            AddPricingHistory("Bow Base Price", dX1, , , , , "=", 85633, setVal, False)
        End If
        ' Bow\Bay Base Charge, first alternative: a casement bow that is not a standard size bow
        ' and is not component parts.
        If wrapProps.CFNotSet_IsCasementBow Then
            wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsCasementBow = False
        End If
        bCalcThis = wrapProps.CF_IsCasementBow
        If bCalcThis Then
            If wrapProps.CFNotSet_IsStandardSizeBow Then
                wrapProps.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBow = False
            End If
            ' The negation targets non-standard sizes, the opposite of the Bow Base Price
            ' sections.
            bCalcThis = Not wrapProps.CF_IsStandardSizeBow
        End If
        If bCalcThis Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCalcThis = Not wrapProps.CF_IsComponentParts
        End If
        ' Second alternative: a vinyl casement bow that is not component parts, whatever its size.
        ' Together the rule is casement bow, not component parts, and either vinyl or not standard
        ' size. For example, a vinyl standard-size casement bow fails the first alternative on
        ' IsStandardSizeBow but passes here.
        If Not bCalcThis Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bCalcThis = wrapProps.CF_IsVinyl
            If bCalcThis Then
                If wrapProps.CFNotSet_IsCasementBow Then
                    wrapProps.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBow = False
                End If
                bCalcThis = wrapProps.CF_IsCasementBow
            End If
            If bCalcThis Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCalcThis = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Table lookup with an empty filter and "1747" as the second argument.
        If bCalcThis Then
            Dim vSize As String
            ' The size argument is the first window's iSeriesID, assigned into a String.
            vSize = w.iSeriesID

            Dim strColor As String
            strColor = String.Empty

            Dim strFilter As String
            strFilter = String.Empty
            dX1 = DataAccess.LookupPricingAttr(strFilter, "1747", vSize, strColor, m_iPriceBookID)

            setVal = dX1

            m_CommonPriceMods.SetPriceModValue("Bow\Bay Base Charge", dX1)

            ' Final "=" entry; the value and setVal are the lookup result.
            AddPricingHistory("Bow\Bay Base Charge", dX1, , , , , "=", 85634, setVal, False)
        End If
    End Sub
End Class
