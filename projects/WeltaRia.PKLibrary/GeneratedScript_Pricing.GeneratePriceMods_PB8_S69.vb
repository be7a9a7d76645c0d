' Applies a fixed, ordered list of conditional price modifications to each window in a pricing
' run, one window at a time. For each window index it pairs the window's info record with its
' price-mod container from m_lUnitPriceMods. It then evaluates seven rules, each an OR of
' AND-chains built from plain field tests and named custom conditions. Custom conditions are
' resolved lazily through CustomCondition and cached on the window record behind CFNotSet_ flags,
' so a test repeated across chains and rules reuses the first answer. Each rule that fires reads
' and writes named values in the container and logs the step through AddPricingHistory; later
' rules read values that earlier ones wrote, so the rule order is part of the result.
Imports ZALDETIA.ComponentLibrary
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing ' allows access to common code

#Region "PB8"

#Region "jitted code from prior releases"

    ''' <summary>
    ''' Runs the rules for window indexes 0 through iWindowCount - 1. m_lUnitPriceMods, lWinInfos
    ''' and lGaInfos must each have at least iWindowCount entries, and lWsInfos at least
    ''' iWindowsetCount, or indexing throws. With iWindowCount of zero nothing changes. Results land
    ''' in the containers held in m_lUnitPriceMods, in the pricing history and in the cached
    ''' condition fields on the window records.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S69(ByVal iWindowCount As Integer, _
        ByVal iMullCount As Integer, _
        ByVal iWindowsetCount As Integer, _
        ByVal oWrap As WeltaRia.AVSAWrapping, _
        ByVal wrapProps As WrapInfo_PB8, _
        ByVal lWsInfos() As WindowSetInfo_PB8, _
        ByVal lMullInfos() As MullInfo_PB8, _
        ByVal lWinInfos() As WindowInfo_PB8, _
        ByVal lGaInfos() As GrilleAppInfo_PB8, _
        ByVal lGlassInfos()() As GlassInfo_PB8, _
        ByVal lSlabInfos()() As SlabInfo_PB8, _
        ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)


        '****************************************
        ' Conditional Modification Sections
        '****************************************
        Dim TempPMC As NonCS_Pricing.PriceModContainer
        Dim TempWin As WindowInfo_PB8
        ' Set by the window-set search inside the loop; it is initialised once, before the window
        ' loop, not at the start of each window.
        Dim TempWS As WindowSetInfo_PB8 = Nothing
        Dim TempGA As GrilleAppInfo_PB8
        Dim sDerivedItemTypeValue As String
        Dim sDerivedSubUnitTypeValue As String
        Dim sPricingAttrName As String
        ' Holds the operand of the rule that just fired (a multiplier, an added amount or a copied
        ' value), so AddPricingHistory can log it beside the new total.
        Dim dMultiplyBy As Single
        ' Single precision, so products carry Single rounding error before the one-decimal Round
        ' calls below.
        Dim fTempPriceModValue As Single
        ' Carries the outcome of each AND-chain: each step runs only while it is still true, and
        ' an "If Not bCondition" block starts the next OR alternative of the same rule.
        Dim bCondition As Boolean
        Dim i As Integer
        Dim j As Integer


        ' Windows
        For i = 0 To iWindowCount - 1
            ' The container at index i belongs to window i, so m_lUnitPriceMods and lWinInfos must
            ' be aligned by position.
            TempPMC = m_lUnitPriceMods(i)
            TempWin = lWinInfos(i)

            TempGA = lGaInfos(i)
            ' Finds the window set whose Windows collection contains this window; Exit For keeps
            ' the earliest match if several sets hold it.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(TempWin.oWindow) Then
                    TempWS = lWsInfos(j)
                    Exit For
                End If
            Next

            ' Rule 87255 fires for series 32 with iCustomSizing of 2, 3 or 4 when
            ' IsSlidingDoorTransom is true. Each sizing value has its own chain, but only the
            ' chain matching the sizing reaches the condition, and all three share one cached
            ' flag.
            bCondition = TempWin.iSeriesID = 32 AndAlso TempWin.iCustomSizing = 2
            If bCondition Then
                ' Lazy cache: the CFNotSet_ flag stays true until the condition has been asked
                ' once; after that CF_ holds the answer and later chains and rules skip the
                ' CustomCondition call.
                If TempWin.CFNotSet_IsSlidingDoorTransom Then
                    ' The parameter object hands the named condition this window's container and
                    ' the current price book id.
                    TempWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsSlidingDoorTransom = False
                End If
                ' A window failing the series or sizing test leaves bCondition false without ever
                ' calling CustomCondition.
                bCondition = TempWin.CF_IsSlidingDoorTransom
            End If
            If Not bCondition Then
                bCondition = TempWin.iSeriesID = 32 AndAlso TempWin.iCustomSizing = 3
                If bCondition Then
                    If TempWin.CFNotSet_IsSlidingDoorTransom Then
                        TempWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = TempWin.CF_IsSlidingDoorTransom
                End If
            End If
            If Not bCondition Then
                bCondition = TempWin.iSeriesID = 32 AndAlso TempWin.iCustomSizing = 4
                If bCondition Then
                    If TempWin.CFNotSet_IsSlidingDoorTransom Then
                        TempWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = TempWin.CF_IsSlidingDoorTransom
                End If
            End If
            ' Fires only after one of the three chains above ended true.
            If bCondition Then
                'pfm: Op Trans and Op Frame
                sDerivedItemTypeValue = CStr(TempWin.iSeriesID)
                sDerivedSubUnitTypeValue = String.Empty
                sPricingAttrName = "Vinyl Non-std door multiplier"
                ' The multiplier is looked up by attribute name with the series ID as item type
                ' and an empty sub-unit type in the current price book. DirectCast throws
                ' InvalidCastException if this instance is not a VSAPKLibrary at run time.
                fTempPriceModValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPricingAttrName, "0", sDerivedItemTypeValue, sDerivedSubUnitTypeValue, m_iPriceBookID)
                dMultiplyBy = fTempPriceModValue
                fTempPriceModValue *= TempPMC.GetPriceModValue("Base Price")
                ' Rounds to the nearest tenth: a multiplier of 1.15 on a Base Price of 213.4 gives
                ' 245.41, stored as 245.4.
                fTempPriceModValue = Round(fTempPriceModValue, 1, RoundingDirections.Nearest)
                TempPMC.SetPriceModValue("Base Price", fTempPriceModValue)
                ' Logs the new Base Price with operator "x" and the multiplier as operand under id
                ' 87255.
                AddPricingHistory("Base Price", fTempPriceModValue, i, -1, SubUnitTypes.None, -1, "x", 87255, dMultiplyBy, False)
            End If

            ' Rule 87256 repeats the series and sizing tests with IsSwingingDoorTransom and the
            ' same multiplier attribute. It reads Base Price after rule 87255 may have changed it,
            ' so a window for which both transom conditions hold is multiplied twice: 200 by 1.1
            ' and again by 1.1 gives 242.0.
            bCondition = TempWin.iSeriesID = 32 AndAlso TempWin.iCustomSizing = 2
            If bCondition Then
                If TempWin.CFNotSet_IsSwingingDoorTransom Then
                    TempWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsSwingingDoorTransom = False
                End If
                bCondition = TempWin.CF_IsSwingingDoorTransom
            End If
            If Not bCondition Then
                bCondition = TempWin.iSeriesID = 32 AndAlso TempWin.iCustomSizing = 3
                If bCondition Then
                    If TempWin.CFNotSet_IsSwingingDoorTransom Then
                        TempWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = TempWin.CF_IsSwingingDoorTransom
                End If
            End If
            If Not bCondition Then
                bCondition = TempWin.iSeriesID = 32 AndAlso TempWin.iCustomSizing = 4
                If bCondition Then
                    If TempWin.CFNotSet_IsSwingingDoorTransom Then
                        TempWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = TempWin.CF_IsSwingingDoorTransom
                End If
            End If
            If bCondition Then
                'pfm: Op Trans and Op Frame
                sDerivedItemTypeValue = CStr(TempWin.iSeriesID)
                sDerivedSubUnitTypeValue = String.Empty
                sPricingAttrName = "Vinyl Non-std door multiplier"
                fTempPriceModValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPricingAttrName, "0", sDerivedItemTypeValue, sDerivedSubUnitTypeValue, m_iPriceBookID)
                dMultiplyBy = fTempPriceModValue
                fTempPriceModValue *= TempPMC.GetPriceModValue("Base Price")
                fTempPriceModValue = Round(fTempPriceModValue, 1, RoundingDirections.Nearest)
                TempPMC.SetPriceModValue("Base Price", fTempPriceModValue)
                ' Same log shape as rule 87255, under id 87256.
                AddPricingHistory("Base Price", fTempPriceModValue, i, -1, SubUnitTypes.None, -1, "x", 87256, dMultiplyBy, False)
            End If

            ' Rule 87257 needs a nominal size answer other than "Oversized", an inswing casement
            ' or inswing French casement, and a custom-size unit. An answer of "Oversized" fails
            ' both chains before any custom condition is asked.
            bCondition = TempWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCondition Then
                If TempWin.CFNotSet_IsInswingCasement Then
                    TempWin.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsInswingCasement = False
                End If
                bCondition = TempWin.CF_IsInswingCasement
            End If
            If bCondition Then
                If TempWin.CFNotSet_IsCustomSizeUnit Then
                    TempWin.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsCustomSizeUnit = False
                End If
                bCondition = TempWin.CF_IsCustomSizeUnit
            End If
            ' Second alternative: the same size test with the French casement condition.
            ' IsCustomSizeUnit may already be cached from the first chain, in which case its
            ' stored answer is reused.
            If Not bCondition Then
                bCondition = TempWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCondition Then
                    If TempWin.CFNotSet_IsInswingFrenchCasement Then
                        TempWin.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bCondition = TempWin.CF_IsInswingFrenchCasement
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsCustomSizeUnit Then
                        TempWin.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCondition = TempWin.CF_IsCustomSizeUnit
                End If
            End If
            If bCondition Then
                'pfm: Op Cus Size 
                fTempPriceModValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(TempPMC, m_iPriceBookID))
                dMultiplyBy = fTempPriceModValue
                ' Added to whatever Non-Standard Size already holds, with no rounding: a charge of
                ' 40 on an existing 0 stores 40 and logs "+" with 40 as operand.
                fTempPriceModValue += TempPMC.GetPriceModValue("Non-Standard Size")
                TempPMC.SetPriceModValue("Non-Standard Size", fTempPriceModValue)
                AddPricingHistory("Non-Standard Size", fTempPriceModValue, i, -1, SubUnitTypes.None, -1, "+", 87257, dMultiplyBy, False)
            End If

            ' Rule 87258 covers series 28 through four alternatives: inswing casement or inswing
            ' French casement, each not special radius, and either IsInswgCSpricedAsCS or, in the
            ' last two chains, IsAllStat false plus IsOversized.
            bCondition = TempWin.iSeriesID = 28
            If bCondition Then
                If TempWin.CFNotSet_IsInswingCasement Then
                    TempWin.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsInswingCasement = False
                End If
                bCondition = TempWin.CF_IsInswingCasement
            End If
            If bCondition Then
                If TempWin.CFNotSet_IsSpecialRadius Then
                    TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsSpecialRadius = False
                End If
                ' Negated: a special-radius window fails this chain, and since every alternative
                ' below repeats the test, the whole rule.
                bCondition = Not TempWin.CF_IsSpecialRadius
            End If
            If bCondition Then
                If TempWin.CFNotSet_IsInswgCSpricedAsCS Then
                    TempWin.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsInswgCSpricedAsCS = False
                End If
                bCondition = TempWin.CF_IsInswgCSpricedAsCS
            End If
            ' Each later alternative re-tests series 28 because bCondition may have turned false
            ' at any earlier step.
            If Not bCondition Then
                bCondition = TempWin.iSeriesID = 28
                If bCondition Then
                    If TempWin.CFNotSet_IsInswingFrenchCasement Then
                        TempWin.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bCondition = TempWin.CF_IsInswingFrenchCasement
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsSpecialRadius Then
                        TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSpecialRadius = False
                    End If
                    bCondition = Not TempWin.CF_IsSpecialRadius
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsInswgCSpricedAsCS Then
                        TempWin.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswgCSpricedAsCS = False
                    End If
                    bCondition = TempWin.CF_IsInswgCSpricedAsCS
                End If
            End If
            ' Third alternative replaces the IsInswgCSpricedAsCS test with IsAllStat false plus
            ' IsOversized.
            If Not bCondition Then
                bCondition = TempWin.iSeriesID = 28
                If bCondition Then
                    If TempWin.CFNotSet_IsAllStat Then
                        TempWin.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsAllStat = False
                    End If
                    bCondition = Not TempWin.CF_IsAllStat
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsInswingCasement Then
                        TempWin.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswingCasement = False
                    End If
                    bCondition = TempWin.CF_IsInswingCasement
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsSpecialRadius Then
                        TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSpecialRadius = False
                    End If
                    bCondition = Not TempWin.CF_IsSpecialRadius
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsOversized Then
                        TempWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsOversized = False
                    End If
                    bCondition = TempWin.CF_IsOversized
                End If
            End If
            ' Fourth alternative: the third one with the French casement condition in place of the
            ' inswing casement one.
            If Not bCondition Then
                bCondition = TempWin.iSeriesID = 28
                If bCondition Then
                    If TempWin.CFNotSet_IsAllStat Then
                        TempWin.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsAllStat = False
                    End If
                    bCondition = Not TempWin.CF_IsAllStat
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsInswingFrenchCasement Then
                        TempWin.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bCondition = TempWin.CF_IsInswingFrenchCasement
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsSpecialRadius Then
                        TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSpecialRadius = False
                    End If
                    bCondition = Not TempWin.CF_IsSpecialRadius
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsOversized Then
                        TempWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsOversized = False
                    End If
                    bCondition = TempWin.CF_IsOversized
                End If
            End If
            ' Fires when any of the four alternatives above ended true.
            If bCondition Then
                'pfm: Std Case and Op Case 2017 base
                fTempPriceModValue = TempPMC.GetPriceModValue("Base Price")
                dMultiplyBy = fTempPriceModValue
                ' Seeds Casement Unit Multiplier with the current Base Price, after any transom
                ' multipliers above, replacing any earlier value; "=" in the history marks a copy
                ' rather than arithmetic.
                TempPMC.SetPriceModValue("Casement Unit Multiplier", fTempPriceModValue)
                AddPricingHistory("Casement Unit Multiplier", fTempPriceModValue, i, -1, SubUnitTypes.None, -1, "=", 87258, dMultiplyBy, False)
            End If

            ' Rule 87259 uses only the first two alternatives of rule 87258, so windows that were
            ' seeded only through IsAllStat and IsOversized do not get the non-standard size
            ' added.
            bCondition = TempWin.iSeriesID = 28
            If bCondition Then
                If TempWin.CFNotSet_IsInswingCasement Then
                    TempWin.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsInswingCasement = False
                End If
                bCondition = TempWin.CF_IsInswingCasement
            End If
            If bCondition Then
                If TempWin.CFNotSet_IsSpecialRadius Then
                    TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsSpecialRadius = False
                End If
                bCondition = Not TempWin.CF_IsSpecialRadius
            End If
            If bCondition Then
                If TempWin.CFNotSet_IsInswgCSpricedAsCS Then
                    TempWin.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsInswgCSpricedAsCS = False
                End If
                bCondition = TempWin.CF_IsInswgCSpricedAsCS
            End If
            If Not bCondition Then
                bCondition = TempWin.iSeriesID = 28
                If bCondition Then
                    If TempWin.CFNotSet_IsInswingFrenchCasement Then
                        TempWin.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bCondition = TempWin.CF_IsInswingFrenchCasement
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsSpecialRadius Then
                        TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSpecialRadius = False
                    End If
                    bCondition = Not TempWin.CF_IsSpecialRadius
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsInswgCSpricedAsCS Then
                        TempWin.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswgCSpricedAsCS = False
                    End If
                    bCondition = TempWin.CF_IsInswgCSpricedAsCS
                End If
            End If
            If bCondition Then
                'pfm: Std Case and Op Case 2017 add non std charge
                fTempPriceModValue = TempPMC.GetPriceModValue("Non-Standard Size")
                ' Adds the Non-Standard Size total, which rule 87257 may just have increased, onto
                ' the seeded value: Base Price 500 copied in and Non-Standard Size 40 give 540,
                ' and the log's operand is the 40.
                dMultiplyBy = fTempPriceModValue
                fTempPriceModValue += TempPMC.GetPriceModValue("Casement Unit Multiplier")
                TempPMC.SetPriceModValue("Casement Unit Multiplier", fTempPriceModValue)
                AddPricingHistory("Casement Unit Multiplier", fTempPriceModValue, i, -1, SubUnitTypes.None, -1, "+", 87259, dMultiplyBy, False)
            End If

            'pfm: Screen Uni on area FW
            bCondition = TempWin.iSeriesID = 28 AndAlso TempWin.DV19_FrameWidthValue <> 36
            ' Rule 87260 excludes frame widths 36, 30, 24, 20 and 16 by exact comparison, so 32
            ' qualifies and 30 does not.
            bCondition = bCondition AndAlso TempWin.DV19_FrameWidthValue <> 30
            bCondition = bCondition AndAlso TempWin.DV19_FrameWidthValue <> 24
            bCondition = bCondition AndAlso TempWin.DV19_FrameWidthValue <> 20
            bCondition = bCondition AndAlso TempWin.DV19_FrameWidthValue <> 16
            ' The screen must be answered "Screen" and its question visible; AndAlso skips
            ' IsVisible when the answer differs.
            bCondition = bCondition AndAlso TempWin.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso IsVisible(TempWin.Q67_HardwareAccessories_Screen)
            ' Unlike the other series 28 rules this one has a single chain, so an inswing French
            ' casement that is not also an inswing casement never receives this screen charge.
            If bCondition Then
                If TempWin.CFNotSet_IsInswingCasement Then
                    TempWin.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsInswingCasement = False
                End If
                bCondition = TempWin.CF_IsInswingCasement
            End If
            If bCondition Then
                If TempWin.CFNotSet_IsSpecialRadius Then
                    TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsSpecialRadius = False
                End If
                bCondition = Not TempWin.CF_IsSpecialRadius
            End If
            If bCondition Then
                If TempWin.CFNotSet_IsInswgCSpricedAsCS Then
                    TempWin.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsInswgCSpricedAsCS = False
                End If
                bCondition = TempWin.CF_IsInswgCSpricedAsCS
            End If
            If bCondition Then
                sDerivedItemTypeValue = TempWin.QV39_Unit_UnitTypeAnswer
                sDerivedSubUnitTypeValue = String.Empty
                sPricingAttrName = "Non-Std Screen - Window 2017."
                ' The screen charge is looked up with the unit type answer as item type and added
                ' to Casement Unit Multiplier without rounding.
                fTempPriceModValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPricingAttrName, "0", sDerivedItemTypeValue, sDerivedSubUnitTypeValue, m_iPriceBookID)
                dMultiplyBy = fTempPriceModValue
                fTempPriceModValue += TempPMC.GetPriceModValue("Casement Unit Multiplier")
                TempPMC.SetPriceModValue("Casement Unit Multiplier", fTempPriceModValue)
                ' Logged with "+" under id 87260; the operand is the looked-up screen charge.
                AddPricingHistory("Casement Unit Multiplier", fTempPriceModValue, i, -1, SubUnitTypes.None, -1, "+", 87260, dMultiplyBy, False)
            End If

            ' Rule 87261 uses the same four alternatives as rule 87258 and scales the value that
            ' rules 87258 through 87260 built up.
            bCondition = TempWin.iSeriesID = 28
            If bCondition Then
                If TempWin.CFNotSet_IsInswingCasement Then
                    TempWin.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsInswingCasement = False
                End If
                bCondition = TempWin.CF_IsInswingCasement
            End If
            If bCondition Then
                If TempWin.CFNotSet_IsSpecialRadius Then
                    TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsSpecialRadius = False
                End If
                bCondition = Not TempWin.CF_IsSpecialRadius
            End If
            If bCondition Then
                If TempWin.CFNotSet_IsInswgCSpricedAsCS Then
                    TempWin.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsInswgCSpricedAsCS = False
                End If
                bCondition = TempWin.CF_IsInswgCSpricedAsCS
            End If
            If Not bCondition Then
                bCondition = TempWin.iSeriesID = 28
                If bCondition Then
                    If TempWin.CFNotSet_IsInswingFrenchCasement Then
                        TempWin.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bCondition = TempWin.CF_IsInswingFrenchCasement
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsSpecialRadius Then
                        TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSpecialRadius = False
                    End If
                    bCondition = Not TempWin.CF_IsSpecialRadius
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsInswgCSpricedAsCS Then
                        TempWin.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswgCSpricedAsCS = False
                    End If
                    bCondition = TempWin.CF_IsInswgCSpricedAsCS
                End If
            End If
            If Not bCondition Then
                bCondition = TempWin.iSeriesID = 28
                If bCondition Then
                    If TempWin.CFNotSet_IsAllStat Then
                        TempWin.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsAllStat = False
                    End If
                    bCondition = Not TempWin.CF_IsAllStat
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsInswingCasement Then
                        TempWin.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswingCasement = False
                    End If
                    bCondition = TempWin.CF_IsInswingCasement
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsSpecialRadius Then
                        TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSpecialRadius = False
                    End If
                    bCondition = Not TempWin.CF_IsSpecialRadius
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsOversized Then
                        TempWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsOversized = False
                    End If
                    bCondition = TempWin.CF_IsOversized
                End If
            End If
            ' Here IsAllStat is resolved before the series test, so any window reaching this
            ' chain, whatever its series, gets that condition evaluated and cached.
            If Not bCondition Then
                If TempWin.CFNotSet_IsAllStat Then
                    TempWin.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                    TempWin.CFNotSet_IsAllStat = False
                End If
                bCondition = TempWin.iSeriesID = 28 AndAlso Not TempWin.CF_IsAllStat
                If bCondition Then
                    If TempWin.CFNotSet_IsInswingFrenchCasement Then
                        TempWin.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bCondition = TempWin.CF_IsInswingFrenchCasement
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsSpecialRadius Then
                        TempWin.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsSpecialRadius = False
                    End If
                    bCondition = Not TempWin.CF_IsSpecialRadius
                End If
                If bCondition Then
                    If TempWin.CFNotSet_IsOversized Then
                        TempWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(TempPMC, m_iPriceBookID))
                        TempWin.CFNotSet_IsOversized = False
                    End If
                    bCondition = TempWin.CF_IsOversized
                End If
            End If
            ' Fires when any of the four alternatives above ended true.
            If bCondition Then
                'pfm:Std Case and Op Case 2017 area multiplier
                sDerivedItemTypeValue = TempWin.QV16_Unit_PricingLookupAnswer
                sDerivedSubUnitTypeValue = String.Empty
                sPricingAttrName = "Inswing CS Oversized Multiplier 2017"
                ' Looked up with the pricing lookup answer as item type and an empty sub-unit
                ' type.
                fTempPriceModValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPricingAttrName, "0", sDerivedItemTypeValue, sDerivedSubUnitTypeValue, m_iPriceBookID)
                dMultiplyBy = fTempPriceModValue
                fTempPriceModValue *= TempPMC.GetPriceModValue("Casement Unit Multiplier")
                ' Rounded to the nearest tenth: 540 times 1.25 gives 675.0, and 541.3 times 1.1
                ' gives 595.43, stored as 595.4.
                fTempPriceModValue = Round(fTempPriceModValue, 1, RoundingDirections.Nearest)
                TempPMC.SetPriceModValue("Casement Unit Multiplier", fTempPriceModValue)
                ' Logged with "x" under id 87261, the last rule applied to this window before the
                ' loop moves to the next index.
                AddPricingHistory("Casement Unit Multiplier", fTempPriceModValue, i, -1, SubUnitTypes.None, -1, "x", 87261, dMultiplyBy, False)
            End If
        Next

    End Sub

#End Region

#End Region

End Class
