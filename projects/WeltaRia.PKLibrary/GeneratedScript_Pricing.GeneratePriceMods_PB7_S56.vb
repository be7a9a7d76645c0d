' Sets the "Non-Standard Screen Size" price modifier for each window by walking the windows by
' index, pairing each one with the price-mod container at the same position in m_lUnitPriceMods,
' and running six rule blocks in a fixed order. Each block builds bStyleCode from up to three
' alternatives, keyed on iCustomSizing being 2, 3 or 4. Each alternative combines exact
' answer-text tests and IsVisible checks with named custom conditions. Custom conditions are
' evaluated lazily through CustomCondition and cached on the WindowInfo_PB7 in CFNotSet_/CF_ field
' pairs, so later tests in any block reuse the first result. When a block passes, it fetches a
' value with DataAccess.LookupPricingAttr for m_iPriceBookID, stores it with SetPriceModValue and
' records it with AddPricingHistory under that block's own constant.
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.DataAccess
Imports WeltaRia.BusinessObjectInterface
Imports WeltaRia.Common


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "Pricing Mod Functions"

#Region "   Window"

    ''' <summary>
    ''' Works on windows 0 to iWindowCount - 1. m_lUnitPriceMods, lWinInfos and lGaInfos must hold
    ''' at least iWindowCount entries, and lWsInfos at least iWindowsetCount, or the List Item call
    ''' or an array index throws. With iWindowCount of zero or less the loop body never runs and
    ''' nothing is priced or recorded. Results go into the shared containers and pricing history;
    ''' nothing is returned.
    ''' </summary>
    <WeltaRia.JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S56(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7 _
                , ByVal lGaInfos() As GrilleAppInfo_PB7 _
                , ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        Dim iWindowIndex As Integer
        ' Starts as Nothing and is reassigned only when a match is found, so a window that is in
        ' no set keeps the set found for the previous window (or Nothing for the first window).
        Dim wsSetInfo As WindowSetInfo_PB7 = Nothing
        Dim iWSIndex As Integer
        ' One flag is shared by all six rule blocks. The first test of every block assigns it
        ' outright, so no block's outcome carries into the next block or the next window.
        Dim bStyleCode As Boolean
        Dim oPriceModCon As  _
         NonCS_Pricing.PriceModContainer
        Dim lCon As List(Of NonCS_Pricing.PriceModContainer)
        Dim wInfo As WindowInfo_PB7
        Dim ga_Info As GeneratedScript_Pricing.GrilleAppInfo_PB7

        ' Each pass prices one window independently. The only per-window state that persists is
        ' what is written to that window's container, the history, and the CF_ cache fields on its
        ' WindowInfo_PB7.
        For iWindowIndex = 0 To iWindowCount - 1
            lCon = m_lUnitPriceMods
            ' Containers are matched to windows by position: window i always prices into
            ' m_lUnitPriceMods(i). The same container is handed to every CustomCondition call for
            ' that window.
            oPriceModCon = lCon.Item(iWindowIndex)
            wInfo = lWinInfos(iWindowIndex)
            ga_Info = lGaInfos(iWindowIndex)
            ' Linear scan over the window sets. Exit For stops at the first set whose Windows list
            ' contains this window, so if a window appears in two sets, the lower index wins.
            For iWSIndex = 0 To iWindowsetCount - 1
                If lWsInfos(iWSIndex).windowSet.Windows.Contains(wInfo.oWindow) Then
                    wsSetInfo = lWsInfos(iWSIndex)
                    Exit For
                End If
            Next

            ' Sizing-2 alternative. The model answer must differ from Magnum, Old World Classic
            ' and Majesta, with the model question visible. The nominal size must not be
            ' Oversized. The screen answer must be exactly "Screen", with the screen question
            ' visible. A hidden model question makes this False even when the model answer itself
            ' would pass.
            bStyleCode = wInfo.iCustomSizing = 2 AndAlso wInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso Me.IsVisible(wInfo.Q35_Unit_Model)
            bStyleCode = bStyleCode AndAlso wInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso Me.IsVisible(wInfo.Q35_Unit_Model)
            bStyleCode = bStyleCode AndAlso wInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso Me.IsVisible(wInfo.Q35_Unit_Model)
            bStyleCode = bStyleCode AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            ' The comparison is exact text, so an answer such as "Oak Wrap Screen" fails here.
            ' That answer is handled only by the last block.
            bStyleCode = bStyleCode AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen)

            ' Lazy cache: CustomCondition runs only while CFNotSet_IsExteriorDoor is True. The
            ' result is stored in CF_IsExteriorDoor and the flag is cleared, so every later test
            ' of this condition for this window reads the stored value. Without the flag line,
            ' CustomCondition would be called again on each test.
            If bStyleCode Then
                If wInfo.CFNotSet_IsExteriorDoor Then
                    wInfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Negated, so an exterior door disqualifies this block. Each following check runs
                ' only while bStyleCode is still True, so the first failing check skips the rest,
                ' including their CustomCondition calls.
                bStyleCode = Not wInfo.CF_IsExteriorDoor
            End If

            ' A French casement is excluded here but required by the next two blocks. Because all
            ' three read the same cached value, this block and those two never both pass for one
            ' window.
            If bStyleCode Then
                If wInfo.CFNotSet_IsFrenchCasement Then
                    wInfo.CF_IsFrenchCasement = Me.CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsFrenchCasement = False
                End If
                bStyleCode = Not wInfo.CF_IsFrenchCasement
            End If

            If bStyleCode Then
                If wInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    wInfo.CF_IsOversizedAwnPricedAsPicture = Me.CustomCondition("IsOversizedAwnPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                bStyleCode = Not wInfo.CF_IsOversizedAwnPricedAsPicture
            End If

            If bStyleCode Then
                If wInfo.CFNotSet_IsSlidingDoor Then
                    wInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsSlidingDoor = False
                End If
                bStyleCode = Not wInfo.CF_IsSlidingDoor
            End If

            If bStyleCode Then
                If wInfo.CFNotSet_IsSpecialRadius Then
                    wInfo.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsSpecialRadius = False
                End If
                bStyleCode = Not wInfo.CF_IsSpecialRadius
            End If

            ' IsVinyl is the last exclusion. After it, bStyleCode is True only if the sizing-2
            ' tests passed and all six cached conditions were False.
            If bStyleCode Then
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bStyleCode = Not wInfo.CF_IsVinyl
            End If

            ' Falls back to the sizing-3 alternative only when sizing 2 failed. Because
            ' iCustomSizing holds one value, at most one alternative can pass its first test.
            ' Example: with iCustomSizing = 3, the sizing-2 line yields False at once, no custom
            ' condition is called, and this branch then runs the same model, size, screen and
            ' condition tests.
            If Not (bStyleCode) Then
                ' Same model exclusions as the sizing-2 alternative, in a different order; AndAlso
                ' makes the result independent of that order.
                bStyleCode = wInfo.iCustomSizing = 3 AndAlso wInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso Me.IsVisible(wInfo.Q35_Unit_Model)
                bStyleCode = bStyleCode AndAlso wInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso Me.IsVisible(wInfo.Q35_Unit_Model)
                bStyleCode = bStyleCode AndAlso wInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso Me.IsVisible(wInfo.Q35_Unit_Model)
                bStyleCode = bStyleCode AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bStyleCode = bStyleCode AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen)

                ' Any condition evaluated in this branch stays cached for the later blocks of the
                ' same window. For example, IsFrenchCasement computed here is only read, not
                ' recomputed, by blocks 2 and 3.
                If bStyleCode Then
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bStyleCode = Not wInfo.CF_IsExteriorDoor
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsFrenchCasement Then
                        wInfo.CF_IsFrenchCasement = Me.CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bStyleCode = Not wInfo.CF_IsFrenchCasement
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        wInfo.CF_IsOversizedAwnPricedAsPicture = Me.CustomCondition("IsOversizedAwnPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bStyleCode = Not wInfo.CF_IsOversizedAwnPricedAsPicture
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bStyleCode = Not wInfo.CF_IsSlidingDoor
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsSpecialRadius Then
                        wInfo.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bStyleCode = Not wInfo.CF_IsSpecialRadius
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bStyleCode = Not wInfo.CF_IsVinyl
                End If
            End If

            ' Sizing-4 alternative with the same tests. If iCustomSizing is outside 2 to 4, all
            ' three alternatives fail on their first line and the block is skipped without any
            ' CustomCondition call.
            If Not (bStyleCode) Then
                bStyleCode = wInfo.iCustomSizing = 4 AndAlso wInfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso Me.IsVisible(wInfo.Q35_Unit_Model)
                bStyleCode = bStyleCode AndAlso wInfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso Me.IsVisible(wInfo.Q35_Unit_Model)
                bStyleCode = bStyleCode AndAlso wInfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso Me.IsVisible(wInfo.Q35_Unit_Model)
                bStyleCode = bStyleCode AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bStyleCode = bStyleCode AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen)

                If bStyleCode Then
                    If wInfo.CFNotSet_IsExteriorDoor Then
                        wInfo.CF_IsExteriorDoor = Me.CustomCondition("IsExteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bStyleCode = Not wInfo.CF_IsExteriorDoor
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsFrenchCasement Then
                        wInfo.CF_IsFrenchCasement = Me.CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bStyleCode = Not wInfo.CF_IsFrenchCasement
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        wInfo.CF_IsOversizedAwnPricedAsPicture = Me.CustomCondition("IsOversizedAwnPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bStyleCode = Not wInfo.CF_IsOversizedAwnPricedAsPicture
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsSlidingDoor Then
                        wInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bStyleCode = Not wInfo.CF_IsSlidingDoor
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsSpecialRadius Then
                        wInfo.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bStyleCode = Not wInfo.CF_IsSpecialRadius
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bStyleCode = Not wInfo.CF_IsVinyl
                End If
            End If

            ' Block 1 passes: the price comes from the table named below, keyed by the
            ' pricing-lookup answer.
            If bStyleCode Then


                'Apply PMG B105S914SK
                Dim sFirstParam As String
                Dim sSecondParam As String
                Dim sTable As String
                Dim dTempVal As Single
                ' Only this block keys its lookup on QV16_Unit_PricingLookupAnswer; the other five
                ' blocks use QV39_Unit_UnitTypeAnswer.
                sFirstParam = wInfo.QV16_Unit_PricingLookupAnswer
                sSecondParam = String.Empty
                ' This name has no trailing period, while the other five blocks pass the same text
                ' ending in a period. Each string is handed to LookupPricingAttr as written.
                sTable = "Non-Std Screen - Window 2017"
                ' The arguments are the table, the literal "0", the key answer, an empty second
                ' key and the current price book. The result is held as a Single.
                dTempVal = Me.DataAccess.LookupPricingAttr(sTable, "0", sFirstParam, sSecondParam, m_iPriceBookID)
                ' A copy of the looked-up value, passed to AddPricingHistory as its own argument
                ' next to dTempVal.
                Dim dTempAddVal As Single = dTempVal

                ' Stores the value on this window's container under "Non-Standard Screen Size",
                ' then logs it with the window index, "=" and the constant 85855. That constant
                ' differs in each of the six blocks. The -1 arguments, one of them cast to
                ' SubUnitTypes, are the same in every block.
                oPriceModCon.SetPriceModValue("Non-Standard Screen Size", dTempVal)

                'Add PkPricing Item "Non-Standard Screen Size"
                Me.AddPricingHistory("Non-Standard Screen Size", dTempVal, iWindowIndex, _
                                     -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 85855, dTempAddVal, False)

            End If

            ' Block 2 starts fresh: bStyleCode is assigned outright from the sizing-2 screen test,
            ' so block 1's result has no effect here. Unlike block 1, there is no model test.
            If wInfo.iCustomSizing = 2 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                bStyleCode = True
            Else
                bStyleCode = False
            End If

            ' Requires a French casement (not negated). If block 1 already evaluated this
            ' condition, the cached value is read.
            If bStyleCode Then
                If wInfo.CFNotSet_IsFrenchCasement Then
                    wInfo.CF_IsFrenchCasement = Me.CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsFrenchCasement = False
                End If
                bStyleCode = wInfo.CF_IsFrenchCasement
            End If

            ' Requires IsFrenchCSpricedAsCS to be True. Block 3 requires the same cached value to
            ' be False, so blocks 2 and 3 never both pass for one window.
            If bStyleCode Then
                If wInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                    wInfo.CF_IsFrenchCSpricedAsCS = Me.CustomCondition("IsFrenchCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                End If
                bStyleCode = wInfo.CF_IsFrenchCSpricedAsCS
            End If

            ' The sizing-3 alternative adds a frame-height test: DV27_FrameHeightValue must be
            ' neither 66 nor 72, with D27_FrameHeightFree visible. Example: iCustomSizing = 3 with
            ' height 66 gives False on the first line, so no CustomCondition runs and the sizing-4
            ' test that follows also fails.
            If Not (bStyleCode) Then
                bStyleCode = wInfo.iCustomSizing = 3 AndAlso wInfo.DV27_FrameHeightValue <> 66 AndAlso Me.IsVisible(wInfo.D27_FrameHeightFree)
                bStyleCode = bStyleCode AndAlso wInfo.DV27_FrameHeightValue <> 72 AndAlso Me.IsVisible(wInfo.D27_FrameHeightFree)
                bStyleCode = bStyleCode AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bStyleCode = bStyleCode AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen)

                If bStyleCode Then
                    If wInfo.CFNotSet_IsFrenchCasement Then
                        wInfo.CF_IsFrenchCasement = Me.CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bStyleCode = wInfo.CF_IsFrenchCasement
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        wInfo.CF_IsFrenchCSpricedAsCS = Me.CustomCondition("IsFrenchCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bStyleCode = wInfo.CF_IsFrenchCSpricedAsCS
                End If
            End If

            ' The sizing-4 alternative sets True only on a match; otherwise bStyleCode stays False
            ' from the failed earlier alternatives.
            If Not (bStyleCode) Then
                If wInfo.iCustomSizing = 4 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                    bStyleCode = True
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsFrenchCasement Then
                        wInfo.CF_IsFrenchCasement = Me.CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bStyleCode = wInfo.CF_IsFrenchCasement
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        wInfo.CF_IsFrenchCSpricedAsCS = Me.CustomCondition("IsFrenchCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bStyleCode = wInfo.CF_IsFrenchCSpricedAsCS
                End If

                ' Only the sizing-4 alternative of this block also requires
                ' IsOversizedAwnPricedAsPicture and IsOversizedCsPricedAsPicture to be False; its
                ' sizing-2 and sizing-3 alternatives do not test them.
                If bStyleCode Then
                    If wInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        wInfo.CF_IsOversizedAwnPricedAsPicture = Me.CustomCondition("IsOversizedAwnPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bStyleCode = Not wInfo.CF_IsOversizedAwnPricedAsPicture
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        wInfo.CF_IsOversizedCsPricedAsPicture = Me.CustomCondition("IsOversizedCsPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bStyleCode = Not wInfo.CF_IsOversizedCsPricedAsPicture
                End If
            End If

            ' Block 2 passes: the price comes from the period-suffixed table, keyed by the
            ' unit-type answer.
            If bStyleCode Then


                'Apply PMG B105S918DK
                Dim sFirstParam As String
                Dim sSecondParam As String
                Dim sTable As String
                Dim dTempVal As Single
                ' The unit-type answer is passed through as is, including when it is empty.
                sFirstParam = wInfo.QV39_Unit_UnitTypeAnswer
                sSecondParam = String.Empty
                sTable = "Non-Std Screen - Window 2017."
                dTempVal = Me.DataAccess.LookupPricingAttr(sTable, "0", sFirstParam, sSecondParam, m_iPriceBookID)
                Dim dTempAddVal As Single = dTempVal

                ' Same price-mod name as block 1. Block 1 excludes French casements and block 2
                ' requires them, so at most one of these two sets it for a window. History is
                ' logged under 85856.
                oPriceModCon.SetPriceModValue("Non-Standard Screen Size", dTempVal)

                'Add PkPricing Item "Non-Standard Screen Size"
                Me.AddPricingHistory("Non-Standard Screen Size", dTempVal, iWindowIndex, _
                                     -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 85856, dTempAddVal, False)

            End If

            ' Block 3 mirrors block 2 but negates IsFrenchCSpricedAsCS. Its sizing-3 alternative
            ' has no frame-height test, so heights of 66 and 72 still qualify here.
            If wInfo.iCustomSizing = 2 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                bStyleCode = True
            Else
                bStyleCode = False
            End If

            If bStyleCode Then
                If wInfo.CFNotSet_IsFrenchCasement Then
                    wInfo.CF_IsFrenchCasement = Me.CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsFrenchCasement = False
                End If
                bStyleCode = wInfo.CF_IsFrenchCasement
            End If

            If bStyleCode Then
                If wInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                    wInfo.CF_IsFrenchCSpricedAsCS = Me.CustomCondition("IsFrenchCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                End If
                ' Negated, unlike block 2: this block needs a French casement that is not priced
                ' as CS.
                bStyleCode = Not wInfo.CF_IsFrenchCSpricedAsCS
            End If

            ' The sizing-3 and sizing-4 fallbacks repeat the sizing-2 screen test and the same two
            ' cached conditions.
            If Not (bStyleCode) Then
                If wInfo.iCustomSizing = 3 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                    bStyleCode = True
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsFrenchCasement Then
                        wInfo.CF_IsFrenchCasement = Me.CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bStyleCode = wInfo.CF_IsFrenchCasement
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        wInfo.CF_IsFrenchCSpricedAsCS = Me.CustomCondition("IsFrenchCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bStyleCode = Not wInfo.CF_IsFrenchCSpricedAsCS
                End If
            End If

            If Not (bStyleCode) Then
                If wInfo.iCustomSizing = 4 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                    bStyleCode = True
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsFrenchCasement Then
                        wInfo.CF_IsFrenchCasement = Me.CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bStyleCode = wInfo.CF_IsFrenchCasement
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        wInfo.CF_IsFrenchCSpricedAsCS = Me.CustomCondition("IsFrenchCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bStyleCode = Not wInfo.CF_IsFrenchCSpricedAsCS
                End If
            End If

            ' Block 3 passes: same table and key as block 2, logged under 85857.
            If bStyleCode Then


                'Apply PMG B105S914S1K
                Dim sFirstParam As String
                Dim sSecondParam As String
                Dim sTable As String
                Dim dTempVal As Single
                sFirstParam = wInfo.QV39_Unit_UnitTypeAnswer
                sSecondParam = String.Empty
                sTable = "Non-Std Screen - Window 2017."
                dTempVal = Me.DataAccess.LookupPricingAttr(sTable, "0", sFirstParam, sSecondParam, m_iPriceBookID)
                Dim dTempAddVal As Single = dTempVal

                oPriceModCon.SetPriceModValue("Non-Standard Screen Size", dTempVal)

                'Add PkPricing Item "Non-Standard Screen Size"
                Me.AddPricingHistory("Non-Standard Screen Size", dTempVal, iWindowIndex, _
                                     -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 85857, dTempAddVal, False)

            End If

            ' Block 4 requires, for sizing 2, 3 or 4, a non-vinyl window that is an inswing
            ' casement. Block 1 also needs non-vinyl and does not test IsInswingCasement, so both
            ' blocks can pass for one window. In that case this block calls SetPriceModValue with
            ' the same name after block 1 did.
            If wInfo.iCustomSizing = 2 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                bStyleCode = True
            Else
                bStyleCode = False
            End If

            If bStyleCode Then
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsVinyl = False
                End If
                ' IsVinyl is read from the cache if block 1 evaluated it for this window;
                ' otherwise it is computed and cached here.
                bStyleCode = Not wInfo.CF_IsVinyl
            End If

            If bStyleCode Then
                If wInfo.CFNotSet_IsInswingCasement Then
                    wInfo.CF_IsInswingCasement = Me.CustomCondition("IsInswingCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsInswingCasement = False
                End If
                ' Not negated: this block prices only windows for which IsInswingCasement is True.
                bStyleCode = wInfo.CF_IsInswingCasement
            End If

            ' Sizing-3 fallback, reached only when the sizing-2 chain left bStyleCode False.
            If Not (bStyleCode) Then
                If wInfo.iCustomSizing = 3 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                    bStyleCode = True
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bStyleCode = Not wInfo.CF_IsVinyl
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsInswingCasement Then
                        wInfo.CF_IsInswingCasement = Me.CustomCondition("IsInswingCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsInswingCasement = False
                    End If
                    bStyleCode = wInfo.CF_IsInswingCasement
                End If
            End If

            ' Sizing-4 fallback with the same two checks.
            If Not (bStyleCode) Then
                If wInfo.iCustomSizing = 4 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                    bStyleCode = True
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bStyleCode = Not wInfo.CF_IsVinyl
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsInswingCasement Then
                        wInfo.CF_IsInswingCasement = Me.CustomCondition("IsInswingCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsInswingCasement = False
                    End If
                    bStyleCode = wInfo.CF_IsInswingCasement
                End If
            End If

            ' Block 4 passes: the lookup is keyed by unit type, and history is logged under 85858.
            If bStyleCode Then


                'Apply PMG B105S918DKV
                Dim sFirstParam As String
                Dim sSecondParam As String
                Dim sTable As String
                Dim dTempVal As Single
                sFirstParam = wInfo.QV39_Unit_UnitTypeAnswer
                sSecondParam = String.Empty
                sTable = "Non-Std Screen - Window 2017."
                dTempVal = Me.DataAccess.LookupPricingAttr(sTable, "0", sFirstParam, sSecondParam, m_iPriceBookID)
                Dim dTempAddVal As Single = dTempVal

                ' When several blocks pass for a window, each calls SetPriceModValue and
                ' AddPricingHistory in block order. What the container finally holds depends on
                ' how SetPriceModValue treats a repeated name.
                oPriceModCon.SetPriceModValue("Non-Standard Screen Size", dTempVal)

                'Add PkPricing Item "Non-Standard Screen Size"
                Me.AddPricingHistory("Non-Standard Screen Size", dTempVal, iWindowIndex, _
                                     -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 85858, dTempAddVal, False)

            End If

            ' Block 5 matches block 4 except that it requires IsInswingFrenchCasement instead of
            ' IsInswingCasement. Its outright assignment again discards block 4's result.
            If wInfo.iCustomSizing = 2 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                bStyleCode = True
            Else
                bStyleCode = False
            End If

            If bStyleCode Then
                If wInfo.CFNotSet_IsVinyl Then
                    wInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsVinyl = False
                End If
                bStyleCode = Not wInfo.CF_IsVinyl
            End If

            If bStyleCode Then
                If wInfo.CFNotSet_IsInswingFrenchCasement Then
                    wInfo.CF_IsInswingFrenchCasement = Me.CustomCondition("IsInswingFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsInswingFrenchCasement = False
                End If
                ' Not negated: only inswing French casements pass. This condition has its own
                ' cache pair, separate from IsInswingCasement.
                bStyleCode = wInfo.CF_IsInswingFrenchCasement
            End If

            ' Sizing-3 fallback with the same vinyl and inswing-French checks.
            If Not (bStyleCode) Then
                If wInfo.iCustomSizing = 3 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                    bStyleCode = True
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bStyleCode = Not wInfo.CF_IsVinyl
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsInswingFrenchCasement Then
                        wInfo.CF_IsInswingFrenchCasement = Me.CustomCondition("IsInswingFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bStyleCode = wInfo.CF_IsInswingFrenchCasement
                End If
            End If

            ' Sizing-4 fallback with the same checks.
            If Not (bStyleCode) Then
                If wInfo.iCustomSizing = 4 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                    bStyleCode = True
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsVinyl Then
                        wInfo.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsVinyl = False
                    End If
                    bStyleCode = Not wInfo.CF_IsVinyl
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsInswingFrenchCasement Then
                        wInfo.CF_IsInswingFrenchCasement = Me.CustomCondition("IsInswingFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bStyleCode = wInfo.CF_IsInswingFrenchCasement
                End If
            End If

            ' Block 5 passes: same table and key as blocks 2 to 4, logged under 85859.
            If bStyleCode Then


                'Apply PMG B105S918DCV
                Dim sFirstParam As String
                Dim sSecondParam As String
                Dim sTable As String
                Dim dTempVal As Single
                sFirstParam = wInfo.QV39_Unit_UnitTypeAnswer
                sSecondParam = String.Empty
                sTable = "Non-Std Screen - Window 2017."
                dTempVal = Me.DataAccess.LookupPricingAttr(sTable, "0", sFirstParam, sSecondParam, m_iPriceBookID)
                Dim dTempAddVal As Single = dTempVal

                ' Same price-mod name as the earlier blocks. If block 4 also passed, this call
                ' comes after it.
                oPriceModCon.SetPriceModValue("Non-Standard Screen Size", dTempVal)

                'Add PkPricing Item "Non-Standard Screen Size"
                Me.AddPricingHistory("Non-Standard Screen Size", dTempVal, iWindowIndex, _
                                     -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 85859, dTempAddVal, False)

            End If

            ' Block 6 is the only block that needs the screen answer "Oak Wrap Screen". Blocks 1
            ' to 5 all need exactly "Screen", so this block never passes for a window that passed
            ' another block.
            If wInfo.iCustomSizing = 2 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Oak Wrap Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                bStyleCode = True
            Else
                bStyleCode = False
            End If

            ' The three checks here are all exclusions. The window must have
            ' IsOversizedAwnPricedAsPicture, IsOversizedCsPricedAsPicture and IsSpecialRadius all
            ' False.
            If bStyleCode Then
                If wInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    wInfo.CF_IsOversizedAwnPricedAsPicture = Me.CustomCondition("IsOversizedAwnPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                bStyleCode = Not wInfo.CF_IsOversizedAwnPricedAsPicture
            End If

            If bStyleCode Then
                If wInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    wInfo.CF_IsOversizedCsPricedAsPicture = Me.CustomCondition("IsOversizedCsPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bStyleCode = Not wInfo.CF_IsOversizedCsPricedAsPicture
            End If

            ' IsSpecialRadius may already be cached from block 1, but only if block 1's screen
            ' test passed. That cannot happen for a window that reaches this point with "Oak Wrap
            ' Screen", so here it is usually computed fresh.
            If bStyleCode Then
                If wInfo.CFNotSet_IsSpecialRadius Then
                    wInfo.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                    wInfo.CFNotSet_IsSpecialRadius = False
                End If
                bStyleCode = Not wInfo.CF_IsSpecialRadius
            End If

            ' Sizing-3 fallback with the same three exclusions; no frame-height or model tests are
            ' applied in this block.
            If Not (bStyleCode) Then
                If wInfo.iCustomSizing = 3 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Oak Wrap Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                    bStyleCode = True
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        wInfo.CF_IsOversizedAwnPricedAsPicture = Me.CustomCondition("IsOversizedAwnPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bStyleCode = Not wInfo.CF_IsOversizedAwnPricedAsPicture
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        wInfo.CF_IsOversizedCsPricedAsPicture = Me.CustomCondition("IsOversizedCsPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bStyleCode = Not wInfo.CF_IsOversizedCsPricedAsPicture
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsSpecialRadius Then
                        wInfo.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bStyleCode = Not wInfo.CF_IsSpecialRadius
                End If
            End If

            ' Sizing-4 fallback, the last chance for this block.
            If Not (bStyleCode) Then
                If wInfo.iCustomSizing = 4 AndAlso wInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso wInfo.QV67_HardwareAccessories_ScreenAnswer = "Oak Wrap Screen" AndAlso Me.IsVisible(wInfo.Q67_HardwareAccessories_Screen) Then
                    bStyleCode = True
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        wInfo.CF_IsOversizedAwnPricedAsPicture = Me.CustomCondition("IsOversizedAwnPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bStyleCode = Not wInfo.CF_IsOversizedAwnPricedAsPicture
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        wInfo.CF_IsOversizedCsPricedAsPicture = Me.CustomCondition("IsOversizedCsPricedAsPicture", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bStyleCode = Not wInfo.CF_IsOversizedCsPricedAsPicture
                End If

                If bStyleCode Then
                    If wInfo.CFNotSet_IsSpecialRadius Then
                        wInfo.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New NonCS_Pricing.CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                        wInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bStyleCode = Not wInfo.CF_IsSpecialRadius
                End If
            End If

            ' Block 6 passes: the price comes from the period-suffixed table and is logged under
            ' 85860.
            If bStyleCode Then


                'Apply PMG B105S918DKA
                Dim sFirstParam As String
                Dim sSecondParam As String
                Dim sTable As String
                Dim dTempVal As Single
                ' Keyed by unit type, like blocks 2 to 5.
                sFirstParam = wInfo.QV39_Unit_UnitTypeAnswer
                sSecondParam = String.Empty
                ' Same table string as blocks 2 to 5. Oak Wrap and plain screens differ here only
                ' in which conditions let the block run, not in the lookup.
                sTable = "Non-Std Screen - Window 2017."
                dTempVal = Me.DataAccess.LookupPricingAttr(sTable, "0", sFirstParam, sSecondParam, m_iPriceBookID)
                Dim dTempAddVal As Single = dTempVal

                ' This is the last pricing step for the window. The loop then moves to the next
                ' index, and that window gets its own container and info and a bStyleCode that
                ' block 1 reassigns.
                oPriceModCon.SetPriceModValue("Non-Standard Screen Size", dTempVal)

                'Add PkPricing Item "Non-Standard Screen Size"
                Me.AddPricingHistory("Non-Standard Screen Size", dTempVal, iWindowIndex, _
                                     -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 85860, dTempAddVal, False)

            End If

        Next


    End Sub

#End Region

#End Region

End Class
