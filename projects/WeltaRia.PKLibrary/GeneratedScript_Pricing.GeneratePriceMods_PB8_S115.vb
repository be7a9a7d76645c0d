' Computes per-window price modifiers for one price book by walking the windows in order and
' testing five independent rules against each window's answers, dimensions and custom conditions.
' Window j is paired by position with the j-th container in m_lUnitPriceMods. Each rule that fires
' writes a named modifier into that container and logs the change through AddPricingHistory.
' Custom condition results are cached on the window info behind CFNotSet_ flags, so within one
' call each named condition is evaluated at most once per window, however many rules test it. The
' rules run in a fixed order, and the fixed-sash rule adds onto whatever "Single Hung" value the
' container holds at that point, which may be the value the rule just before it set.
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Prices windows 0 through iWindowCount - 1. lWinInfos, lGaInfos and m_lUnitPriceMods must
    ''' each hold at least iWindowCount entries, and lWsInfos at least iWindowsetCount, or the
    ''' indexing below throws. With iWindowCount = 0 the loop body never runs and no container is
    ''' touched. A rule that does not fire leaves its key in the container unchanged, so any value
    ''' already stored under that key stays.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB8_S115(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' lTempValue is the value written into the container. lTempSum is the amount the current
        ' rule contributed. The two are equal for the "=" rules, but for the "+" rule lTempSum
        ' holds only the increment.
        Dim lTempSum, lTempValue As Single
        Dim oGa2ndInfo As GrilleAppInfo_PB8
        Dim sUnit_ProductTypeText, sModel As String
        Dim sPriceGroup As String
        ' Reused by every rule. Each rule begins by assigning it afresh, so the outcome of one
        ' rule never carries into the next.
        Dim bConditionsMet As Boolean
        Dim oPriceMod2ndContainer As PriceModContainer
        Dim oWindowInfo As WindowInfo_PB8
        Dim windowSetInfo As WindowSetInfo_PB8 = Nothing

        Dim j As Integer = 0
        While (j < iWindowCount)
            ' The CType throws InvalidCastException if m_lUnitPriceMods holds anything other than
            ' a List(Of PriceModContainer). Item(j) ties this container to lWinInfos(j) purely by
            ' list position, so both collections must be in the same window order.
            oPriceMod2ndContainer = CType(m_lUnitPriceMods, List(Of PriceModContainer)).Item(j)
            oWindowInfo = lWinInfos(j)
            oGa2ndInfo = lGaInfos(j)

            For k As Integer = 0 To iWindowsetCount - 1
                If (CType(lWsInfos(k).windowSet.Windows, ArrayList).Contains(oWindowInfo.oWindow)) Then
                    windowSetInfo = lWsInfos(k)
                    Exit For
                End If
            Next

            ' The "Lock Box Prep" rule is an OR of three AND-groups, and each later group runs
            ' only while bConditionsMet is still False. This first group needs a frame width
            ' strictly above 48.0 that passes IsVisible, a "Lock Box" answer, and then both
            ' IsAwning and IsLooseFrame. A width of exactly 48.0 fails, while 48.5 passes. Because
            ' AndAlso short-circuits, IsVisible is not called when the width test fails.
            bConditionsMet = (oWindowInfo.DV19_FrameWidthValue > 48.0 AndAlso IsVisible(oWindowInfo.D19_FrameWidthFree)) AndAlso (oWindowInfo.QV21_Unit_VintageAnswer = "Lock Box")
            If (bConditionsMet = True) Then
                ' Lazy caching pattern used throughout: CustomCondition runs only while the
                ' CFNotSet_ flag is True. Its result is then stored in the CF_ field and the flag
                ' is cleared, so later rules in this iteration read the stored answer instead of
                ' calling CustomCondition again. A condition that is never reached in any rule is
                ' never evaluated at all.
                If (oWindowInfo.CFNotSet_IsAwning) Then
                    oWindowInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsAwning = False
                End If
                ' This overwrites the size and answer result with the condition value, so the
                ' AND-chain continues only if IsAwning is True.
                bConditionsMet = oWindowInfo.CF_IsAwning
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                    oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                bConditionsMet = oWindowInfo.CF_IsLooseFrame
            End If
            ' The second alternative is the same as the first with frame height (strictly above
            ' 36.0) in place of width. It is reached only when the first group failed. If IsAwning
            ' was already cached as False there, it is read back here without another
            ' CustomCondition call.
            If (bConditionsMet = False) Then
                bConditionsMet = ((oWindowInfo.DV27_FrameHeightValue > 36.0 AndAlso IsVisible(oWindowInfo.D27_FrameHeightFree)) AndAlso (oWindowInfo.QV21_Unit_VintageAnswer = "Lock Box"))
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsAwning) Then
                        oWindowInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsAwning = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsAwning
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsLooseFrame
                End If
            End If
            ' The third alternative has no size test: any "Lock Box" window that is a casement
            ' with a loose frame qualifies. For example, a 40-wide, 30-high Lock Box casement
            ' fails both size groups, then passes here if IsCasement and IsLooseFrame both return
            ' True.
            If (bConditionsMet = False) Then
                bConditionsMet = (oWindowInfo.QV21_Unit_VintageAnswer = "Lock Box")
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsCasement) Then
                        oWindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsCasement = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsCasement
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsLooseFrame
                End If
            End If
            If (bConditionsMet = True) Then
                sUnit_ProductTypeText = oWindowInfo.QV16_Unit_PricingLookupAnswer
                sModel = String.Empty
                sPriceGroup = "CS Lockbox Add 2017"
                ' The lookup uses price group "CS Lockbox Add 2017" with the fixed second argument
                ' "0", this window's QV16 answer as the product type text and an empty model. The
                ' returned value replaces, rather than adds to, any earlier "Lock Box Prep" value.
                lTempValue = DataAccess.LookupPricingAttr(sPriceGroup, "0", sUnit_ProductTypeText, sModel, m_iPriceBookID)

                lTempSum = lTempValue
                'Add price to the pm by item position.
                oPriceMod2ndContainer.SetPriceModValue("Lock Box Prep", lTempValue)
                ' Each AddPricingHistory call logs the modifier name, the stored value, the window
                ' index j, three -1 arguments, the operator ("=" for replace, "+" for add), a
                ' distinct number per rule, the contribution lTempSum, and False.
                AddPricingHistory("Lock Box Prep", lTempValue, j, -1, -1, -1, "=", 87484, lTempSum, False)
            End If
            ' The "Single Hung" rule needs iPType = 9 and then eight custom conditions that must
            ' all be False: component kit, loose combination, glass, grille, jambliner, sash,
            ' screen, and vinyl. The chain stops at the first condition that is True, so
            ' conditions after it stay uncached for this rule.
            bConditionsMet = (oWindowInfo.iPType = 9)
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsComponentPartKit) Then
                    oWindowInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsComponentPartKit = False
                End If
                ' Not inverts the cached result, so a True condition here disqualifies the window.
                bConditionsMet = Not (oWindowInfo.CF_IsComponentPartKit)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseCombination) Then
                    oWindowInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseCombination = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseCombination)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseGlass)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseGrille) Then
                    oWindowInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGrille = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseGrille)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseJambliner) Then
                    oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseJambliner = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseJambliner)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseSash) Then
                    oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseSash = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseSash)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseScreen) Then
                    oWindowInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseScreen = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseScreen)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsVinyl) Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsVinyl)
            End If
            If (bConditionsMet = True) Then
                ' This block is reached only when iPType = 9, so the product type text is always
                ' "9" here. Unlike the Lock Box lookup, the model is passed from the QV35 answer,
                ' for example "Sterling".
                sUnit_ProductTypeText = CStr(CInt(oWindowInfo.iPType))
                sModel = oWindowInfo.QV35_Unit_ModelAnswer
                sPriceGroup = "SingleHungAdd 2017"
                ' Looks up price group "SingleHungAdd 2017" with the same fixed "0" argument and
                ' the current price book. The result replaces any earlier "Single Hung" value.
                lTempValue = DataAccess.LookupPricingAttr(sPriceGroup, "0", sUnit_ProductTypeText, sModel, m_iPriceBookID)

                lTempSum = lTempValue
                'Add price to the pm by item position.
                oPriceMod2ndContainer.SetPriceModValue("Single Hung", lTempValue)
                AddPricingHistory("Single Hung", lTempValue, j, -1, -1, -1, "=", 87485, lTempSum, False)
            End If
            ' The fixed-sash add needs iPType = 9, the model "Sterling" and the
            ' both-sash-stationary answer "Yes", with both fields passing IsVisible. It applies no
            ' custom conditions, so it can fire even when the "Single Hung" rule above was blocked
            ' by a loose-part condition.
            bConditionsMet = ((oWindowInfo.iPType = 9 AndAlso oWindowInfo.QV35_Unit_ModelAnswer = "Sterling") AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)) AndAlso (oWindowInfo.QV186_Unit_BothSashStationaryAnswer = "Yes" AndAlso IsVisible(oWindowInfo.Q186_Unit_BothSashStationary))
            If (bConditionsMet = True) Then
                ' The amount comes from the custom value "ReturnFixedSashPrice" rather than a
                ' table lookup.
                lTempValue = CustomValue("ReturnFixedSashPrice", New CustomPricingValueParam(oPriceMod2ndContainer, m_iPriceBookID))

                lTempSum = lTempValue
                'Sum the price mod by item position.
                lTempValue += oPriceMod2ndContainer.GetPriceModValue("Single Hung")
                ' The increment is added to whatever "Single Hung" already holds. For example, 120
                ' set by the rule above plus a fixed-sash value of 30 stores 150, and the history
                ' entry records "+" with value 150 and sum 30. If the previous rule did not fire,
                ' the base is whatever the container already held under that key.
                oPriceMod2ndContainer.SetPriceModValue("Single Hung", lTempValue)
                AddPricingHistory("Single Hung", lTempValue, j, -1, -1, -1, "+", 87486, lTempSum, False)
            End If
            ' The "Sterling" rule is an OR of four AND-groups, all requiring the sash split "Even"
            ' and a visible model field. This first group is model "Sterling", not a component
            ' kit, IsDoubleHung, none of the loose combination, glass, grille, jambliner or screen
            ' conditions, and IsOversized. Unlike the "Single Hung" rule, IsLooseSash and IsVinyl
            ' play no part here.
            bConditionsMet = ((oWindowInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWindowInfo.D75_SashSplit)) AndAlso (oWindowInfo.QV35_Unit_ModelAnswer = "Sterling" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)))
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsComponentPartKit) Then
                    oWindowInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsComponentPartKit = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsComponentPartKit)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsDoubleHung) Then
                    oWindowInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsDoubleHung = False
                End If
                ' This is a positive test, so the group continues only for double hung windows.
                bConditionsMet = oWindowInfo.CF_IsDoubleHung
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseCombination) Then
                    oWindowInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseCombination = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseCombination)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseGlass)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseGrille) Then
                    oWindowInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGrille = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseGrille)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseJambliner) Then
                    oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseJambliner = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseJambliner)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseScreen) Then
                    oWindowInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseScreen = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseScreen)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsOversized) Then
                    oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsOversized = False
                End If
                bConditionsMet = oWindowInfo.CF_IsOversized
            End If
            ' The second group repeats the "Sterling" checks but, instead of IsDoubleHung,
            ' requires IsSingleHung as the last step after IsOversized. Conditions cached by the
            ' first group are reused here, so an oversized Sterling window that failed only on
            ' IsDoubleHung reaches IsSingleHung without re-evaluating the others.
            If (bConditionsMet = False) Then
                bConditionsMet = ((oWindowInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWindowInfo.D75_SashSplit)) AndAlso (oWindowInfo.QV35_Unit_ModelAnswer = "Sterling" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)))
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsComponentPartKit) Then
                        oWindowInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsComponentPartKit = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsComponentPartKit)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseCombination) Then
                        oWindowInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseCombination)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseGlass)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseGrille) Then
                        oWindowInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseGrille)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseJambliner) Then
                        oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseJambliner)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseScreen) Then
                        oWindowInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseScreen = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseScreen)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsOversized) Then
                        oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOversized = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsOversized
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsSingleHung) Then
                        oWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsSingleHung
                End If
            End If
            ' The third group is the double hung variant for the model text "XL Sterling". Both
            ' the model and the split must match exactly, so "Sterling" and "XL Sterling" never
            ' satisfy the same group.
            If (bConditionsMet = False) Then
                bConditionsMet = ((oWindowInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWindowInfo.D75_SashSplit)) AndAlso (oWindowInfo.QV35_Unit_ModelAnswer = "XL Sterling" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)))
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsComponentPartKit) Then
                        oWindowInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsComponentPartKit = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsComponentPartKit)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsDoubleHung) Then
                        oWindowInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHung = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsDoubleHung
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseCombination) Then
                        oWindowInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseCombination)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseGlass)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseGrille) Then
                        oWindowInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseGrille)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseJambliner) Then
                        oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseJambliner)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseScreen) Then
                        oWindowInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseScreen = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseScreen)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsOversized) Then
                        oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOversized = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsOversized
                End If
            End If
            ' The fourth group is the single hung variant for "XL Sterling", ending with
            ' IsOversized and then IsSingleHung, as in the second group.
            If (bConditionsMet = False) Then
                bConditionsMet = ((oWindowInfo.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(oWindowInfo.D75_SashSplit)) AndAlso (oWindowInfo.QV35_Unit_ModelAnswer = "XL Sterling" AndAlso IsVisible(oWindowInfo.Q35_Unit_Model)))
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsComponentPartKit) Then
                        oWindowInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsComponentPartKit = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsComponentPartKit)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseCombination) Then
                        oWindowInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseCombination = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseCombination)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseGlass)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseGrille) Then
                        oWindowInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGrille = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseGrille)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseJambliner) Then
                        oWindowInfo.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseJambliner = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseJambliner)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseScreen) Then
                        oWindowInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseScreen = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseScreen)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsOversized) Then
                        oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOversized = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsOversized
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsSingleHung) Then
                        oWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsSingleHung
                End If
            End If
            If (bConditionsMet = True) Then
                ' Any of the four groups leads to the same amount, taken from the custom value
                ' "ReturnOversizedSterlingAdd". It replaces any earlier "Sterling" value and is
                ' logged with "=".
                lTempValue = CustomValue("ReturnOversizedSterlingAdd", New CustomPricingValueParam(oPriceMod2ndContainer, m_iPriceBookID))

                lTempSum = lTempValue
                'Add price to the pm by item position.
                oPriceMod2ndContainer.SetPriceModValue("Sterling", lTempValue)
                AddPricingHistory("Sterling", lTempValue, j, -1, -1, -1, "=", 87489, lTempSum, False)
            End If
            ' The "Equal Sash" rule is an OR of two AND-groups. Both need the sash split answer to
            ' equal this exact text character for character and to pass IsVisible, followed by not
            ' IsForgent, not IsLooseGlass and not IsLooseScreen. This first group then requires
            ' IsPictureSlider and IsVinyl, both positive tests.
            bConditionsMet = (oWindowInfo.DV75_SashSplitAnswer = "1/3 - 1/3 - 1/30.3333333" AndAlso IsVisible(oWindowInfo.D75_SashSplit))
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsForgent) Then
                    oWindowInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsForgent = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsForgent)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseGlass)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsLooseScreen) Then
                    oWindowInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseScreen = False
                End If
                bConditionsMet = Not (oWindowInfo.CF_IsLooseScreen)
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsPictureSlider) Then
                    oWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsPictureSlider = False
                End If
                bConditionsMet = oWindowInfo.CF_IsPictureSlider
            End If
            If (bConditionsMet = True) Then
                If (oWindowInfo.CFNotSet_IsVinyl) Then
                    oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bConditionsMet = oWindowInfo.CF_IsVinyl
            End If
            ' The second group differs only by requiring IsTripleSlider in place of
            ' IsPictureSlider. Forgent, glass and screen results cached by the first group are
            ' reused here, so only IsTripleSlider, and IsVinyl if it is still unset, may trigger
            ' new CustomCondition calls.
            If (bConditionsMet = False) Then
                bConditionsMet = (oWindowInfo.DV75_SashSplitAnswer = "1/3 - 1/3 - 1/30.3333333" AndAlso IsVisible(oWindowInfo.D75_SashSplit))
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsForgent) Then
                        oWindowInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsForgent = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsForgent)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseGlass)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsLooseScreen) Then
                        oWindowInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseScreen = False
                    End If
                    bConditionsMet = Not (oWindowInfo.CF_IsLooseScreen)
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsTripleSlider) Then
                        oWindowInfo.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsTripleSlider = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsTripleSlider
                End If
                If (bConditionsMet = True) Then
                    If (oWindowInfo.CFNotSet_IsVinyl) Then
                        oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod2ndContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsVinyl = False
                    End If
                    bConditionsMet = oWindowInfo.CF_IsVinyl
                End If
            End If
            If (bConditionsMet = True) Then
                sUnit_ProductTypeText = oWindowInfo.QV16_Unit_PricingLookupAnswer
                sModel = String.Empty
                sPriceGroup = "TSL Equal Sash - vinyl"
                ' The lookup uses price group "TSL Equal Sash - vinyl" with the QV16 answer and an
                ' empty model, as the Lock Box lookup does. The result replaces any earlier "Equal
                ' Sash" value.
                lTempValue = DataAccess.LookupPricingAttr(sPriceGroup, "0", sUnit_ProductTypeText, sModel, m_iPriceBookID)

                lTempSum = lTempValue
                'Add price to the pm by item position.
                oPriceMod2ndContainer.SetPriceModValue("Equal Sash", lTempValue)
                AddPricingHistory("Equal Sash", lTempValue, j, -1, -1, -1, "=", 87492, lTempSum, False)
            End If

            ' The loop has no early exit, so every window from 0 to iWindowCount - 1 runs through
            ' all five rules in the same order.
            j = j + 1
        End While
    End Sub

End Class
