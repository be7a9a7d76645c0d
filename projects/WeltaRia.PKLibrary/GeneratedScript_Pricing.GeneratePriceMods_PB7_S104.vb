' Prices door hardware for each window in a unit. For every window index it takes that window's
' price-modifier container, finds the window set holding the window, and then walks twelve ordered
' hardware cases until one qualifies. Each case pairs one door-hardware answer, plus the
' visibility of its question, with the same five custom conditions. Those condition results are
' cached on the window info through CFNotSet_ flags, so within this method each is computed at
' most once per window. When a case qualifies, the answer text is looked up as a SKU, the price
' found is added to the container's existing Hardware modifier, and the step is recorded in
' pricing history; a window that matches no case leaves both untouched.
Imports Paradigm.ShapesAVL
Imports Paradigm.Primitives
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.Interface
Imports System.Runtime.InteropServices
Imports ParadigmSvc = WeltaRia.ServiceInterface

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " Window Price Modifiers "
    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1. m_lUnitPriceMods, lWinInfos and lGaInfos are all read
    ''' at the same index i, so each must hold at least iWindowCount entries, and lWsInfos must hold
    ''' at least iWindowsetCount. With an iWindowCount of zero or less the loop body never runs and
    ''' nothing is priced. Results leave the method only through the containers in m_lUnitPriceMods,
    ''' the pricing history, and the CF_ values cached on each window info.
    ''' </summary>
    <WeltaRia.JitInPKCaching()>
    Private Sub GeneratePriceMods_PB7_S104(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Holds the looked-up price first and then that price plus the existing Hardware modifier,
        ' so the amounts are kept in single precision.
        Dim iVal As Single
        ' Keeps the looked-up price on its own, before the existing modifier is added, so the
        ' history call can report both the base amount and the new total.
        Dim iSum1_Hardware As Single
        Dim oWI As WindowInfo_PB7
        Dim oGA As GrilleAppInfo_PB7
        ' Starts as Nothing because the search below may find no set. It is not reset for each
        ' window, so a window that no set contains keeps the set found for the previous window.
        Dim oWSI As WindowSetInfo_PB7 = Nothing
        Dim sSKU As String
        Dim zero As Integer = 0
        ' Declared outside the window loop and reused by the window-set search for every window.
        Dim j As Integer
        'AvsPart Variables
        Dim avsQualifierMatrix As String
        Dim avsCheck As String
        ' Qualification flag threaded through every case. Each case after the first runs only
        ' while it is False, and the pricing step at the end runs only if it ends True.
        Dim bDoIt As Boolean
        ' Per-window container whose Hardware modifier is read and overwritten by the pricing
        ' step.
        Dim oPMC As NonCS_Pricing.PriceModContainer

        For i As Integer = zero To iWindowCount - 1
            ' Chosen by the window's own index, so each window accumulates its modifiers in a
            ' separate container.
            oPMC = m_lUnitPriceMods(i)
            ' Window info whose hardware answer, visibility question and cached CF_ results drive
            ' every case below.
            oWI = lWinInfos(i)
            oGA = lGaInfos(i)

            'Code to Find the Windowset
            For j = 0 To iWindowsetCount - 1
                ' The first window set whose Windows collection contains this window wins, because
                ' Exit For stops the search. If a window appears in two sets, the one at the lower
                ' index is used.
                If lWsInfos(j).windowSet.Windows.Contains(oWI.oWindow) Then
                    oWSI = lWsInfos(j)
                    Exit For
                End If
            Next

            '///////////////////////////
            '///////////////////////////
            'Begin PriceMod Formulas
            '///////////////////////////
            '///////////////////////////
            #Region "Hardware"
            'Case 1 in Hardware.ppr; filename: Case_1_Hardware_ID2069_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '(([QV112/HardwareAccessories/DoorHardware]="Multi-Point Prep")
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Prep" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
            ' bDoIt was just reassigned from this window's own answer, so no result carries over
            ' from the previous window. The five custom checks follow in a fixed order, and each
            ' runs only while every earlier one passed, so one failed check skips all remaining
            ' CustomCondition calls.
            If bDoIt Then
                ' The CFNotSet_ flag guards the cache. The condition is evaluated through
                ' CustomCondition only while the flag is still set; after that the stored CF_
                ' value is reused.
                If oWI.CFNotSet_IsComponentPartsSillOnly Then
                    ' CustomCondition receives a new parameter object built from this window's
                    ' container and the current price book, so the cached result belongs to this
                    ' window.
                    oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    ' Clearing the flag after storing the result is what lets later reads use the
                    ' cache. Without this line every visit would call CustomCondition again.
                    oWI.CFNotSet_IsComponentPartsSillOnly = False
                End If
                ' Negated, so the case qualifies only when the condition is False. Example: if
                ' IsComponentPartsSillOnly returns True, bDoIt becomes False here, the next four
                ' checks are skipped, and their flags stay set.
                bDoIt = Not oWI.CF_IsComponentPartsSillOnly
            End If
            If bDoIt Then
                If oWI.CFNotSet_IsLooseSash Then
                    oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWI.CFNotSet_IsLooseSash = False
                End If
                ' Also negated: a loose-sash window fails this case.
                bDoIt = Not oWI.CF_IsLooseSash
            End If
            If bDoIt Then
                ' Reached only by windows that passed the first two checks. For the other windows
                ' this flag stays set and CF_IsSlidingDoor keeps whatever value it already had.
                If oWI.CFNotSet_IsSlidingDoor Then
                    oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWI.CFNotSet_IsSlidingDoor = False
                End If
                ' Not negated, unlike the two checks before it: this case needs the condition to
                ' be True.
                bDoIt = oWI.CF_IsSlidingDoor
            End If
            If bDoIt Then
                If oWI.CFNotSet_IsTwoWide Then
                    oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWI.CFNotSet_IsTwoWide = False
                End If
                ' Also required True, so only windows for which both IsSlidingDoor and IsTwoWide
                ' hold get past this point.
                bDoIt = oWI.CF_IsTwoWide
            End If
            If bDoIt Then
                If oWI.CFNotSet_IsVinyl Then
                    oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWI.CFNotSet_IsVinyl = False
                End If
                ' Negated again. After this step bDoIt is True only if the answer matched, the
                ' question was visible, the first two conditions were False, the next two were
                ' True and this one was False.
                bDoIt = Not oWI.CF_IsVinyl
            End If
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 2 in Hardware.ppr; filename: Case_2_Hardware_ID2070_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '((Not (sericesid = 29) AndAlso [QV112/HardwareAccessories/DoorHardware]="No Lock - No Prep")
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' The only case with an extra term. A window with iSeriesID 29 and the answer "No
                ' Lock - No Prep" fails here, falls through the remaining cases on their answer
                ' text, and gets no Hardware price. The If Not bDoIt guard means this case is
                ' tried only when case 1 did not qualify.
                bDoIt = (oWI.iSeriesID <> 29 AndAlso oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "No Lock - No Prep" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    ' Every case compares against a different answer literal, so at most one case
                    ' per window reaches its custom checks in this method. Any cached value found
                    ' here therefore comes from a flag cleared outside this method.
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    ' Polarity is the same as in case 1. The checks are copied into each case, so
                    ' changing one case's copy changes only that answer's qualification.
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 3 in Hardware.ppr; filename: Case_3_Hardware_ID2071_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '([QV112/HardwareAccessories/DoorHardware]="Single Point Prep"
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' Tried only when neither earlier case qualified. The comparison is whole-string
                ' equality, so "Allure Single Point Prep", "C Handle Single Point Prep" and
                ' "Square Single Point Prep" do not match here and reach their own cases below.
                bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Prep" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 4 in Hardware.ppr; filename: Case_4_Hardware_ID2072_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '([QV112/HardwareAccessories/DoorHardware]="#404 Multi-Point Prep"
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' "#404 Multi-Point Prep" differs from case 1's "Multi-Point Prep" as a whole
                ' string, so equality keeps the two apart, and the order of these cases does not
                ' change which one matches.
                bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "#404 Multi-Point Prep" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 5 in Hardware.ppr; filename: Case_5_Hardware_ID2073_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '([QV112/HardwareAccessories/DoorHardware]="Allure Single Point Lock w/ Guts Only"
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' Visibility is decided by IsVisible on the question object alone. A stored answer
                ' on a hidden question fails every case, so such a window is never priced here
                ' whatever its answer says.
                bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Lock w/ Guts Only" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 6 in Hardware.ppr; filename: Case_6_Hardware_ID2074_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '([QV112/HardwareAccessories/DoorHardware]="Allure Single Point Prep"
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' AndAlso short-circuits, so IsVisible is called only once the answer text
                ' matches. For a window whose answer matches no case, neither IsVisible nor any
                ' CustomCondition is called in this method.
                bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "Allure Single Point Prep" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 7 in Hardware.ppr; filename: Case_7_Hardware_ID2094_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '([QV112/HardwareAccessories/DoorHardware]="C Handle Single Point Prep"
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' Only the answer literal differs from case 1; the five checks and their polarity
                ' are the same.
                bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "C Handle Single Point Prep" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 8 in Hardware.ppr; filename: Case_8_Hardware_ID2227_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '([QV112/HardwareAccessories/DoorHardware]="Dallas Multi-Point Prep"
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' Example: a window answering "Dallas Multi-Point Prep", with its question visible
                ' and custom results False, False, True, True, False, passes all five steps. bDoIt
                ' ends True and cases 9 to 12 are skipped.
                bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "Dallas Multi-Point Prep" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 9 in Hardware.ppr; filename: Case_9_Hardware_ID2402_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '([QV112/HardwareAccessories/DoorHardware]="Dual Point Flush Pull Prep"
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' Example: if this answer matches but IsSlidingDoor is False, bDoIt stays False.
                ' Cases 10 to 12 still run, fail on their answer text, and the window gets no
                ' Hardware price.
                bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "Dual Point Flush Pull Prep" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 10 in Hardware.ppr; filename: Case_10_Hardware_ID2214_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '([QV112/HardwareAccessories/DoorHardware]="Madison Dual Point Prep"
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' Like every other case, this one shares no code with the rest. Adding a condition
                ' to all twelve answers means editing each block.
                bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "Madison Dual Point Prep" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 11 in Hardware.ppr; filename: Case_11_Hardware_ID4696_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '([QV112/HardwareAccessories/DoorHardware]="Square Single Point Lock w/ Guts Only"
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' The guts-only answer is matched apart from case 12 by its exact text, though
                ' both end in the same lookup below.
                bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Lock w/ Guts Only" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            '///////////////////////////
            'If did not qualify for last part (include all ENDIFs from last part)
            '///////////////////////////
            #Region "Hardware"
            'Case 12 in Hardware.ppr; filename: Case_12_Hardware_ID4697_1.pmd
            'Begin Criteria
            'Begin ComplexBlocks
            '([QV112/HardwareAccessories/DoorHardware]="Square Single Point Prep"
            'AND Visible([Q112/HardwareAccessories/DoorHardware]))
            'End ComplexBlocks
            'End Criteria

            If Not bDoIt Then
                ' Last case. If it fails too, bDoIt leaves the chain False and the pricing block
                ' below is skipped for this window.
                bDoIt = (oWI.QV112_HardwareAccessories_DoorHardwareAnswer = "Square Single Point Prep" AndAlso IsVisible(oWI.Q112_HardwareAccessories_DoorHardware))
                If bDoIt Then
                    If oWI.CFNotSet_IsComponentPartsSillOnly Then
                        oWI.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bDoIt = Not oWI.CF_IsComponentPartsSillOnly
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsLooseSash Then
                        oWI.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsLooseSash = False
                    End If
                    bDoIt = Not oWI.CF_IsLooseSash
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsSlidingDoor Then
                        oWI.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsSlidingDoor = False
                    End If
                    bDoIt = oWI.CF_IsSlidingDoor
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsTwoWide Then
                        oWI.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsTwoWide = False
                    End If
                    bDoIt = oWI.CF_IsTwoWide
                End If
                If bDoIt Then
                    If oWI.CFNotSet_IsVinyl Then
                        oWI.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWI.CFNotSet_IsVinyl = False
                    End If
                    bDoIt = Not oWI.CF_IsVinyl
                End If
            End If 'Not bDoIt
            #End Region

            'Begin PartsList
            '[ Hardware :=  LookupPricing("","1742",[QV112/HardwareAccessories/DoorHardwareAnswer],"1","",BookID,"",0,BOOK*!";Hardware")+ PM(Hardware)[i]); <- R.HeaderFieldSeparator -> "Hardware"]
            'End PartsList

            If bDoIt Then
                ' The SKU priced is the answer text itself rather than anything chosen per case.
                ' All twelve cases price through the same lookup; the cases decide only whether
                ' pricing happens.
                sSKU = oWI.QV112_HardwareAccessories_DoorHardwareAnswer
                ' Both strings are set again right before each lookup, so no value from an earlier
                ' window is passed along.
                avsQualifierMatrix = String.Empty
                avsCheck = String.Empty
                ' Looks up the price for this SKU under the fixed key "1742" in the current price
                ' book; iVal receives the returned amount.
                iVal = DataAccess.LookupPricingAttr(avsCheck, "1742", sSKU, avsQualifierMatrix, m_iPriceBookID)
                ' The base amount is saved before accumulation so the history record can show it
                ' apart from the total.
                iSum1_Hardware = iVal
                ' Adds the price to whatever the Hardware modifier already holds for this window,
                ' so earlier contributions are kept. Example: a lookup of 40 with an existing 15
                ' gives an iVal of 55.
                iVal += oPMC.GetPriceModValue("Hardware")
                ' Overwrites the Hardware modifier with the combined total, 55 in the example
                ' above.
                oPMC.SetPriceModValue("Hardware", iVal)
                ' Records the total (55) and the base (40) against window index i with the "+"
                ' operator, so the history shows both. The -1 arguments, SubUnitTypes.NoneButOK
                ' and 86135 are passed as fixed values.
                AddPricingHistory("Hardware", iVal, i, -1, SubUnitTypes.NoneButOK, -1, "+", 86135, iSum1_Hardware, False)
            End If 'bDoIt

        Next
    End Sub
#End Region

End Class
