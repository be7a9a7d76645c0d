' Computes three price modifiers for each unit: a multiplied "Wide Stiles" adjustment on the unit,
' a "Special Stiles\Rails" price on each glass sub-unit, and a "Combo" price on the unit. For
' every unit index it walks a series of alternative rule branches. Each branch is an AND of answer
' checks, visibility checks and named custom conditions, and evaluation stops once one branch
' succeeds. Custom conditions are evaluated lazily and stored on the per-unit and per-glass info
' objects through paired CFNotSet_ and CF_ fields, so a condition reached by several branches runs
' at most once per info object. Every value written through SetPriceModValue is also logged with
' AddPricingHistory, carrying the unit index, the sub-unit index or -1, the sub-unit type, an
' operator symbol and a numeric rule identifier.
Imports WeltaRia.PKLibrary.PricingUtils
Imports ZALDETIA.Language
Imports WeltaRia.AllEnumerations
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region " PB8 "
#Region "Services"
#Region "GeneratePriceMods_PB8_S120"

    ''' <summary>
    ''' Runs once over all units. The shared field m_lUnitPriceMods and the arrays lWinInfos,
    ''' lGaInfos and lGlassInfos are all indexed by the same unit index, so each must hold at least
    ''' iWindowCount entries in the same unit order, or the indexing throws. iWindowsetCount bounds
    ''' the scan of lWsInfos and must not exceed its length. With iWindowCount of zero the loop body
    ''' never runs and no modifier or history entry is written.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S120(ByVal iWindowCount As Integer, _
                                           ByVal iMullCount As Integer, _
                                           ByVal iWindowsetCount As Integer, _
                                           ByVal oWrap As AVSAWrapping, _
                                           ByVal wrapProps As WrapInfo_PB8, _
                                           ByVal lWsInfos() As WindowSetInfo_PB8, _
                                           ByVal lMullInfos() As MullInfo_PB8, _
                                           ByVal lWinInfos() As WindowInfo_PB8, _
                                           ByVal lGaInfos() As GrilleAppInfo_PB8, _
                                           ByVal lGlassInfos()() As GlassInfo_PB8, _
                                           ByVal lSlabInfos()() As SlabInfo_PB8, _
                                           ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)


        ' Scratch values shared by all three modifier blocks: nTotal carries the value that is
        ' stored and fCost the value logged as the cost beside it. Each block assigns both before
        ' using them, so nothing carries over from one unit or sub-unit to the next.
        Dim nTotal As Single, fCost As Single
        ' Declared outside the unit loop. When no window set contains the current unit's window,
        ' it keeps the set found for an earlier unit, or Nothing if no earlier unit matched.
        Dim oWs As WindowSetInfo_PB8 = Nothing
        ' i is the unit index shared by the price-mod container, the window info, the grille info
        ' and the outer index of the glass info table. It is also passed to every
        ' AddPricingHistory call as the unit position.
        For i As Integer = 0 To iWindowCount - 1
            ' The unit's container is both where modifier values are read and written and the
            ' argument handed to every unit-level custom condition and custom value, so conditions
            ' and stored prices refer to the same unit.
            Dim oPmc As NonCS_Pricing.PriceModContainer = m_lUnitPriceMods(i)
            Dim oUnitInfo As WindowInfo_PB8 = lWinInfos(i)
            Dim oGaInfo As GrilleAppInfo_PB8 = lGaInfos(i)

            ' Linear search with Exit For: when the same window appears in several sets, the set
            ' with the lowest index wins. The cost is up to iWindowsetCount Contains checks per
            ' unit.
            For j As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oUnitInfo.oWindow) = True Then
                    oWs = lWsInfos(j)
                    Exit For
                End If
            Next

            ' bFlag holds the running result of the current rule branch. The unit-level branches
            ' are chained by "If bFlag = False", which makes them an OR of ANDs. The first branch
            ' to end true leaves the flag true, and every later branch is skipped without
            ' evaluating any of its tests.
            Dim bFlag As Boolean = False

            'Q35_Unit_Model = Unit.Model (QV35_Unit_ModelAnswer=Garden-Aire, Unit.Insulated Panels.Optional Stiles and Rails = Yes)
            'ChangeStiles.Qty = SubUnitBasedUnitSize
            bFlag = ((oUnitInfo.QV35_Unit_ModelAnswer = "Garden-Aire" AndAlso IsVisible(oUnitInfo.Q35_Unit_Model)))
            'Q17_Unit_NominalSize = Unit.Nominal Size (QV17_Unit_NominalSizeAnswer<>Oversized)
            'ChangeStiles.Qty = SubUnitBasedUnitSize
            bFlag = (bFlag AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' First Wide Stiles branch: a visible Garden-Aire model answer with a size that is not
            ' Oversized. It then requires IsCompleteUnit, IsFourWide, IsSlidingDoor,
            ' IsSubUnitIncludedSash and IsWideStiles, each checked only while the flag is still
            ' true. A false result anywhere ends the branch without calling the remaining
            ' conditions, so their CFNotSet_ flags stay set.
            If bFlag = True Then
                ' Memoisation pattern used for every custom condition in this method. The
                ' CFNotSet_ flag marks the condition as not yet evaluated. On first use the result
                ' is stored in the matching CF_ field and the flag is cleared. Later branches, and
                ' any later reader of the same info object, reuse the stored value instead of
                ' calling CustomCondition again.
                If oUnitInfo.CFNotSet_IsCompleteUnit = True Then
                    ' Each evaluation builds a new parameter object from the unit's container and
                    ' m_iPriceBookID. Nothing in this method sets the CFNotSet_ flag back to true,
                    ' so a later pass over the same info object reads the stored result rather
                    ' than re-evaluating it.
                    oUnitInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsCompleteUnit
                    ' The flag is cleared only after the result has been stored. If
                    ' CustomCondition throws, the flag stays set and the condition is attempted
                    ' again the next time a branch reaches it.
                    oUnitInfo.CFNotSet_IsCompleteUnit = False
                End If
                ' Reads the cached field rather than the call's return value, so the same line
                ' works whether the condition was evaluated just now or stored earlier by another
                ' branch.
                bFlag = oUnitInfo.CF_IsCompleteUnit
            End If
            'ChangeStiles.Qty = SubUnitBasedUnitSize
            If bFlag = True Then
                ' IsFourWide is needed only by the complete-unit branches: the first, the fourth
                ' (wood model) and the seventh (no model test). Whichever of them reaches it first
                ' pays for the evaluation.
                If oUnitInfo.CFNotSet_IsFourWide = True Then
                    oUnitInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsFourWide
                    oUnitInfo.CFNotSet_IsFourWide = False
                End If
                bFlag = oUnitInfo.CF_IsFourWide
            End If
            'ChangeStiles.Qty = SubUnitBasedUnitSize
            If bFlag = True Then
                ' IsSlidingDoor appears in all nine unit-level branches. Once any branch gets this
                ' far, the stored value serves every later branch for this unit.
                If oUnitInfo.CFNotSet_IsSlidingDoor = True Then
                    oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSlidingDoor
                    oUnitInfo.CFNotSet_IsSlidingDoor = False
                End If
                bFlag = oUnitInfo.CF_IsSlidingDoor
            End If
            'ChangeStiles.Qty = SubUnitBasedUnitSize
            If bFlag = True Then
                ' IsSubUnitIncludedSash is also required by all nine unit-level branches. A unit
                ' whose stored value is false cannot receive the Wide Stiles modifier through any
                ' branch.
                If oUnitInfo.CFNotSet_IsSubUnitIncludedSash = True Then
                    oUnitInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSubUnitIncludedSash
                    oUnitInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bFlag = oUnitInfo.CF_IsSubUnitIncludedSash
            End If
            'ChangeStiles.Qty = SubUnitBasedUnitSize
            If bFlag = True Then
                ' IsWideStiles closes every unit-level branch, so it is the last condition
                ' evaluated. It runs only for units that have passed every earlier test of at
                ' least one branch.
                If oUnitInfo.CFNotSet_IsWideStiles = True Then
                    oUnitInfo.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsWideStiles
                    oUnitInfo.CFNotSet_IsWideStiles = False
                End If
                bFlag = oUnitInfo.CF_IsWideStiles
            End If
            ' Second branch: visible Garden-Aire model, visible FAAFL hinging and a size that is
            ' not Oversized. It then requires IsLooseSash, IsSlidingDoor, IsSUAll,
            ' IsSubUnitIncludedSash and IsWideStiles. The flag is reassigned from the model
            ' comparison rather than ANDed, so the first branch's false result does not carry into
            ' this one.
            If bFlag = False Then
                'Q35_Unit_Model = Unit.Model (QV35_Unit_ModelAnswer=Garden-Aire, Unit.Insulated Panels.Optional Stiles and Rails = Yes)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = ((oUnitInfo.QV35_Unit_ModelAnswer = "Garden-Aire" AndAlso IsVisible(oUnitInfo.Q35_Unit_Model)))
                'Q20_Unit_Hinging = Unit.Hinging (QV20_Unit_HingingAnswer=FAAFL, Unit.Hinging = Visible)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV20_Unit_HingingAnswer = "FAAFL" AndAlso IsVisible(oUnitInfo.Q20_Unit_Hinging))
                'Q17_Unit_NominalSize = Unit.Nominal Size (QV17_Unit_NominalSizeAnswer<>Oversized)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    ' IsLooseSash takes the place of the IsCompleteUnit and IsFourWide pair. Every
                    ' hinging-based branch starts its custom conditions here, so for a unit with a
                    ' matching hinging answer this is the first condition those branches evaluate.
                    If oUnitInfo.CFNotSet_IsLooseSash = True Then
                        oUnitInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsLooseSash
                        oUnitInfo.CFNotSet_IsLooseSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsLooseSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    ' Usually read from the store by this point: any earlier branch that reached
                    ' IsSlidingDoor has already recorded it on this unit info.
                    If oUnitInfo.CFNotSet_IsSlidingDoor = True Then
                        oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSlidingDoor
                        oUnitInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bFlag = oUnitInfo.CF_IsSlidingDoor
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    ' IsSUAll is checked only in the six branches that also require FAAFL or FAAFR
                    ' hinging, never in the complete-unit branches.
                    If oUnitInfo.CFNotSet_IsSUAll = True Then
                        oUnitInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSUAll
                        oUnitInfo.CFNotSet_IsSUAll = False
                    End If
                    bFlag = oUnitInfo.CF_IsSUAll
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSubUnitIncludedSash = True Then
                        oUnitInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSubUnitIncludedSash
                        oUnitInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsSubUnitIncludedSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsWideStiles = True Then
                        oUnitInfo.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsWideStiles
                        oUnitInfo.CFNotSet_IsWideStiles = False
                    End If
                    bFlag = oUnitInfo.CF_IsWideStiles
                End If
            End If
            ' Third branch mirrors the second with FAAFR hinging instead of FAAFL. For example,
            ' take a Garden-Aire unit with visible FAAFR hinging that is not Oversized. The second
            ' branch fails on the hinging comparison without calling any custom condition, and
            ' this branch then evaluates IsLooseSash and the rest, reading IsSlidingDoor from the
            ' store if the first branch got that far.
            If bFlag = False Then
                'Q35_Unit_Model = Unit.Model (QV35_Unit_ModelAnswer=Garden-Aire, Unit.Insulated Panels.Optional Stiles and Rails = Yes)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = ((oUnitInfo.QV35_Unit_ModelAnswer = "Garden-Aire" AndAlso IsVisible(oUnitInfo.Q35_Unit_Model)))
                'Q20_Unit_Hinging = Unit.Hinging (QV20_Unit_HingingAnswer=FAAFR, Unit.Hinging = Visible)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV20_Unit_HingingAnswer = "FAAFR" AndAlso IsVisible(oUnitInfo.Q20_Unit_Hinging))
                'Q17_Unit_NominalSize = Unit.Nominal Size (QV17_Unit_NominalSizeAnswer<>Oversized)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsLooseSash = True Then
                        oUnitInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsLooseSash
                        oUnitInfo.CFNotSet_IsLooseSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsLooseSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSlidingDoor = True Then
                        oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSlidingDoor
                        oUnitInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bFlag = oUnitInfo.CF_IsSlidingDoor
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSUAll = True Then
                        oUnitInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSUAll
                        oUnitInfo.CFNotSet_IsSUAll = False
                    End If
                    bFlag = oUnitInfo.CF_IsSUAll
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSubUnitIncludedSash = True Then
                        oUnitInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSubUnitIncludedSash
                        oUnitInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsSubUnitIncludedSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsWideStiles = True Then
                        oUnitInfo.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsWideStiles
                        oUnitInfo.CFNotSet_IsWideStiles = False
                    End If
                    bFlag = oUnitInfo.CF_IsWideStiles
                End If
            End If
            ' Fourth branch repeats the first for the "Complementary Forgent - Wood" model answer.
            ' A unit has one model answer, so at most one of the first and fourth branches can
            ' pass the model test. With AndAlso, the other fails on the string comparison without
            ' calling IsVisible.
            If bFlag = False Then
                'Q35_Unit_Model = Unit.Model (QV35_Unit_ModelAnswer=Complementary Forgent - Wood, Unit.Model = Visible, Unit.Insulated Panels.Optional Stiles and Rails = Yes)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = ((oUnitInfo.QV35_Unit_ModelAnswer = "Complementary Forgent - Wood" AndAlso IsVisible(oUnitInfo.Q35_Unit_Model)))
                'Q17_Unit_NominalSize = Unit.Nominal Size (QV17_Unit_NominalSizeAnswer<>Oversized)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsCompleteUnit = True Then
                        oUnitInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsCompleteUnit
                        oUnitInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bFlag = oUnitInfo.CF_IsCompleteUnit
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsFourWide = True Then
                        oUnitInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsFourWide
                        oUnitInfo.CFNotSet_IsFourWide = False
                    End If
                    bFlag = oUnitInfo.CF_IsFourWide
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSlidingDoor = True Then
                        oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSlidingDoor
                        oUnitInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bFlag = oUnitInfo.CF_IsSlidingDoor
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSubUnitIncludedSash = True Then
                        oUnitInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSubUnitIncludedSash
                        oUnitInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsSubUnitIncludedSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsWideStiles = True Then
                        oUnitInfo.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsWideStiles
                        oUnitInfo.CFNotSet_IsWideStiles = False
                    End If
                    bFlag = oUnitInfo.CF_IsWideStiles
                End If
            End If
            ' Fifth branch: the wood model with visible FAAFL hinging and a size that is not
            ' Oversized, followed by the same loose-sash chain as the second branch.
            If bFlag = False Then
                'Q35_Unit_Model = Unit.Model (QV35_Unit_ModelAnswer=Complementary Forgent - Wood, Unit.Model = Visible, Unit.Insulated Panels.Optional Stiles and Rails = Yes)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = ((oUnitInfo.QV35_Unit_ModelAnswer = "Complementary Forgent - Wood" AndAlso IsVisible(oUnitInfo.Q35_Unit_Model)))
                'Q20_Unit_Hinging = Unit.Hinging (QV20_Unit_HingingAnswer=FAAFL, Unit.Hinging = Visible)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV20_Unit_HingingAnswer = "FAAFL" AndAlso IsVisible(oUnitInfo.Q20_Unit_Hinging))
                'Q17_Unit_NominalSize = Unit.Nominal Size (QV17_Unit_NominalSizeAnswer<>Oversized)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsLooseSash = True Then
                        oUnitInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsLooseSash
                        oUnitInfo.CFNotSet_IsLooseSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsLooseSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSlidingDoor = True Then
                        oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSlidingDoor
                        oUnitInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bFlag = oUnitInfo.CF_IsSlidingDoor
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSUAll = True Then
                        oUnitInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSUAll
                        oUnitInfo.CFNotSet_IsSUAll = False
                    End If
                    bFlag = oUnitInfo.CF_IsSUAll
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSubUnitIncludedSash = True Then
                        oUnitInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSubUnitIncludedSash
                        oUnitInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsSubUnitIncludedSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsWideStiles = True Then
                        oUnitInfo.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsWideStiles
                        oUnitInfo.CFNotSet_IsWideStiles = False
                    End If
                    bFlag = oUnitInfo.CF_IsWideStiles
                End If
            End If
            ' Sixth branch: the wood model with visible FAAFR hinging, followed by the same
            ' loose-sash chain.
            If bFlag = False Then
                'Q35_Unit_Model = Unit.Model (QV35_Unit_ModelAnswer=Complementary Forgent - Wood, Unit.Model = Visible, Unit.Insulated Panels.Optional Stiles and Rails = Yes)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = ((oUnitInfo.QV35_Unit_ModelAnswer = "Complementary Forgent - Wood" AndAlso IsVisible(oUnitInfo.Q35_Unit_Model)))
                'Q20_Unit_Hinging = Unit.Hinging (QV20_Unit_HingingAnswer=FAAFR, Unit.Hinging = Visible)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV20_Unit_HingingAnswer = "FAAFR" AndAlso IsVisible(oUnitInfo.Q20_Unit_Hinging))
                'Q17_Unit_NominalSize = Unit.Nominal Size (QV17_Unit_NominalSizeAnswer<>Oversized)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsLooseSash = True Then
                        oUnitInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsLooseSash
                        oUnitInfo.CFNotSet_IsLooseSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsLooseSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSlidingDoor = True Then
                        oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSlidingDoor
                        oUnitInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bFlag = oUnitInfo.CF_IsSlidingDoor
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSUAll = True Then
                        oUnitInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSUAll
                        oUnitInfo.CFNotSet_IsSUAll = False
                    End If
                    bFlag = oUnitInfo.CF_IsSUAll
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSubUnitIncludedSash = True Then
                        oUnitInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSubUnitIncludedSash
                        oUnitInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsSubUnitIncludedSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsWideStiles = True Then
                        oUnitInfo.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsWideStiles
                        oUnitInfo.CFNotSet_IsWideStiles = False
                    End If
                    bFlag = oUnitInfo.CF_IsWideStiles
                End If
            End If
            ' Seventh branch has no model test and needs only a size that is not Oversized before
            ' the complete-unit chain. It adds IsVistaLuxe between IsSubUnitIncludedSash and
            ' IsWideStiles. Any model answer can reach Wide Stiles here if the custom conditions
            ' hold, which makes the custom conditions the only gate on the model.
            If bFlag = False Then
                'Q17_Unit_NominalSize = Unit.Nominal Size (QV17_Unit_NominalSizeAnswer<>Oversized)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsCompleteUnit = True Then
                        oUnitInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsCompleteUnit
                        oUnitInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bFlag = oUnitInfo.CF_IsCompleteUnit
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsFourWide = True Then
                        oUnitInfo.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsFourWide
                        oUnitInfo.CFNotSet_IsFourWide = False
                    End If
                    bFlag = oUnitInfo.CF_IsFourWide
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSlidingDoor = True Then
                        oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSlidingDoor
                        oUnitInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bFlag = oUnitInfo.CF_IsSlidingDoor
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSubUnitIncludedSash = True Then
                        oUnitInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSubUnitIncludedSash
                        oUnitInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsSubUnitIncludedSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    ' IsVistaLuxe is reached only by the three model-independent branches. For a
                    ' unit that already passed an earlier branch, it is never evaluated and its
                    ' CFNotSet_ flag stays set.
                    If oUnitInfo.CFNotSet_IsVistaLuxe = True Then
                        oUnitInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsVistaLuxe
                        oUnitInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bFlag = oUnitInfo.CF_IsVistaLuxe
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsWideStiles = True Then
                        oUnitInfo.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsWideStiles
                        oUnitInfo.CFNotSet_IsWideStiles = False
                    End If
                    bFlag = oUnitInfo.CF_IsWideStiles
                End If
            End If
            ' Eighth branch: visible FAAFL hinging with no model test and a size that is not
            ' Oversized. It then runs the loose-sash chain with IsVistaLuxe placed before
            ' IsWideStiles.
            If bFlag = False Then
                'Q20_Unit_Hinging = Unit.Hinging (QV20_Unit_HingingAnswer=FAAFL, Unit.Hinging = Visible)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (oUnitInfo.QV20_Unit_HingingAnswer = "FAAFL" AndAlso IsVisible(oUnitInfo.Q20_Unit_Hinging))
                'Q17_Unit_NominalSize = Unit.Nominal Size (QV17_Unit_NominalSizeAnswer<>Oversized)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsLooseSash = True Then
                        oUnitInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsLooseSash
                        oUnitInfo.CFNotSet_IsLooseSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsLooseSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSlidingDoor = True Then
                        oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSlidingDoor
                        oUnitInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bFlag = oUnitInfo.CF_IsSlidingDoor
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSUAll = True Then
                        oUnitInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSUAll
                        oUnitInfo.CFNotSet_IsSUAll = False
                    End If
                    bFlag = oUnitInfo.CF_IsSUAll
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSubUnitIncludedSash = True Then
                        oUnitInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSubUnitIncludedSash
                        oUnitInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsSubUnitIncludedSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsVistaLuxe = True Then
                        oUnitInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsVistaLuxe
                        oUnitInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bFlag = oUnitInfo.CF_IsVistaLuxe
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsWideStiles = True Then
                        oUnitInfo.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsWideStiles
                        oUnitInfo.CFNotSet_IsWideStiles = False
                    End If
                    bFlag = oUnitInfo.CF_IsWideStiles
                End If
            End If
            ' Ninth and last unit-level branch: visible FAAFR hinging with no model test, followed
            ' by the same chain as the eighth. If this one also ends false, the unit's Wide Stiles
            ' value is left untouched.
            If bFlag = False Then
                'Q20_Unit_Hinging = Unit.Hinging (QV20_Unit_HingingAnswer=FAAFR, Unit.Hinging = Visible)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (oUnitInfo.QV20_Unit_HingingAnswer = "FAAFR" AndAlso IsVisible(oUnitInfo.Q20_Unit_Hinging))
                'Q17_Unit_NominalSize = Unit.Nominal Size (QV17_Unit_NominalSizeAnswer<>Oversized)
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                bFlag = (bFlag AndAlso oUnitInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsLooseSash = True Then
                        oUnitInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsLooseSash
                        oUnitInfo.CFNotSet_IsLooseSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsLooseSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSlidingDoor = True Then
                        oUnitInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSlidingDoor
                        oUnitInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bFlag = oUnitInfo.CF_IsSlidingDoor
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSUAll = True Then
                        oUnitInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSUAll
                        oUnitInfo.CFNotSet_IsSUAll = False
                    End If
                    bFlag = oUnitInfo.CF_IsSUAll
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsSubUnitIncludedSash = True Then
                        oUnitInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsSubUnitIncludedSash
                        oUnitInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bFlag = oUnitInfo.CF_IsSubUnitIncludedSash
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsVistaLuxe = True Then
                        oUnitInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsVistaLuxe
                        oUnitInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bFlag = oUnitInfo.CF_IsVistaLuxe
                End If
                'ChangeStiles.Qty = SubUnitBasedUnitSize
                If bFlag = True Then
                    If oUnitInfo.CFNotSet_IsWideStiles = True Then
                        oUnitInfo.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsWideStiles
                        oUnitInfo.CFNotSet_IsWideStiles = False
                    End If
                    bFlag = oUnitInfo.CF_IsWideStiles
                End If
            End If
            ' Reached with the combined result of all nine branches. The modifier is applied at
            ' most once per unit, however many branches would have matched, because later branches
            ' are skipped after the first success.
            If bFlag = True Then
                nTotal = 0.0!

                ' The total is reset to zero and then given a fixed amount, so the factor is 4 on
                ' every pass.
                nTotal += 4.0!

                ' fCost keeps the factor of 4 before multiplication, so the history records the
                ' factor as the cost and the product as the value.
                fCost = nTotal
                ' Multiplies the container's current Wide Stiles value by the factor, scaling the
                ' modifier rather than replacing it. For example, a current value of 1.5 becomes 4
                ' × 1.5 = 6.0, and a current value of 0 stays 0.
                nTotal = nTotal * oPmc.GetPriceModValue("Wide Stiles")
                ' Writes the product back under the same name that was just read, so the read
                ' above must come before this write.
                oPmc.SetPriceModValue("Wide Stiles", nTotal)
                ' The "x" symbol matches the multiplication above, unlike the "=" used for the
                ' assigned prices below. The values -1, SubUnitTypes.NotSet and -1 mark this as a
                ' unit-level entry with no sub-unit, and 87510 identifies the rule.
                AddPricingHistory("Wide Stiles", nTotal, i, -1, SubUnitTypes.NotSet, -1, "x", 87510, fCost, False)
                'End TotalField.Set


            End If
            ' Iterates the unit's glass sub-unit containers. lGlassInfos(i) must hold at least as
            ' many entries, in the same order. A unit with no glass sub-units skips this loop and
            ' goes straight to the Combo check.
            For j As Integer = 0 To oPmc.lSubUnits(SubUnitTypes.Glass).Count - 1
                ' Glass-level custom conditions and the glass price receive this sub-unit
                ' container rather than the unit's, so they are evaluated for the individual glass
                ' entry.
                Dim oPmc_GE As NonCS_Pricing.PriceModContainer = oPmc.lSubUnits(SubUnitTypes.Glass)(j)
                ' The glass info keeps its own CFNotSet_/CF_ store, separate from the unit's.
                ' IsSlidingDoor or IsSubUnitIncludedSash stored on the unit is not reused here and
                ' is evaluated again for each glass entry.
                Dim oUnitInfo_GE As GlassInfo_PB8 = lGlassInfos(i)(j)

                'Q80_Unit_Model = Unit.Model (QV80_Unit_ModelAnswer=Garden-Aire, Unit.Glass And Weather.Optional Stiles and Rails = Yes, Unit.Model = Visible)
                'Changestiles.Qty = GlassBasedQty
                'ShowStilesandRailsX.Qty = GlassBasedQty
                bFlag = ((oUnitInfo_GE.QV80_Unit_ModelAnswer = "Garden-Aire" AndAlso IsVisible(oUnitInfo_GE.Q80_Unit_Model)))
                'Q189_Unit_PanelStyle = Unit.Panel Style (QV189_Unit_PanelStyleAnswer=Specify Stiles and Rails, Unit.Panel Style = Visible)
                'Changestiles.Qty = GlassBasedQty
                'ShowStilesandRailsX.Qty = GlassBasedQty
                bFlag = (bFlag AndAlso oUnitInfo_GE.QV189_Unit_PanelStyleAnswer = "Specify Stiles and Rails" AndAlso IsVisible(oUnitInfo_GE.Q189_Unit_PanelStyle))
                'Changestiles.Qty = GlassBasedQty
                'ShowStilesandRailsX.Qty = GlassBasedQty
                If bFlag = True Then
                    ' The first glass branch starts by reassigning the flag rather than ANDing it,
                    ' so the unit-level Wide Stiles result does not carry into the glass rules. It
                    ' requires a visible Garden-Aire model and a visible "Specify Stiles and
                    ' Rails" panel style, then IsSlidingDoor, IsSubUnitIncludedSash and a
                    ' TurnedOff result of false.
                    If oUnitInfo_GE.CFNotSet_IsSlidingDoor = True Then
                        oUnitInfo_GE.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSlidingDoor
                        oUnitInfo_GE.CFNotSet_IsSlidingDoor = False
                    End If
                    bFlag = oUnitInfo_GE.CF_IsSlidingDoor
                End If
                'Changestiles.Qty = GlassBasedQty
                'ShowStilesandRailsX.Qty = GlassBasedQty
                If bFlag = True Then
                    If oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = True Then
                        oUnitInfo_GE.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSubUnitIncludedSash
                        oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bFlag = oUnitInfo_GE.CF_IsSubUnitIncludedSash
                End If
                'Changestiles.Qty = GlassBasedQty
                'ShowStilesandRailsX.Qty = GlassBasedQty
                If bFlag = True Then
                    ' TurnedOff is the one inverted test. It is stored like any other condition,
                    ' but a stored true makes the branch fail.
                    If oUnitInfo_GE.CFNotSet_TurnedOff = True Then
                        oUnitInfo_GE.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'TurnedOff
                        oUnitInfo_GE.CFNotSet_TurnedOff = False
                    End If
                    ' Comparing with False turns the stored value into a pass condition. A glass
                    ' entry with TurnedOff true fails the panel-style branches, but it can still
                    ' pass the Modify Stiles and Rails branches, none of which checks TurnedOff.
                    bFlag = (oUnitInfo_GE.CF_TurnedOff = False)
                End If
                'TurnOffComponent.Qty = GlassBasedQty
                If bFlag = False Then
                    'D190_ModifyStilesandRails = Detail.Modify Stiles and Rails (DV190_ModifyStilesandRailsAnswer=Yes, Detail.Modify Stiles and Rails = Visible)
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    bFlag = (oUnitInfo_GE.DV190_ModifyStilesandRailsAnswer = "Yes" AndAlso IsVisible(oUnitInfo_GE.D190_ModifyStilesandRails))
                    'Q80_Unit_Model = Unit.Model (QV80_Unit_ModelAnswer=Garden-Aire, Unit.Glass And Weather.Optional Stiles and Rails = Yes, Unit.Model = Visible)
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    bFlag = (bFlag AndAlso oUnitInfo_GE.QV80_Unit_ModelAnswer = "Garden-Aire" AndAlso IsVisible(oUnitInfo_GE.Q80_Unit_Model))
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        ' Second glass branch: a visible "Yes" to Modify Stiles and Rails together
                        ' with the visible Garden-Aire model, then IsSlidingDoor and
                        ' IsSubUnitIncludedSash. It has no TurnedOff check.
                        If oUnitInfo_GE.CFNotSet_IsSlidingDoor = True Then
                            oUnitInfo_GE.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSlidingDoor
                            oUnitInfo_GE.CFNotSet_IsSlidingDoor = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsSlidingDoor
                    End If
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = True Then
                            oUnitInfo_GE.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSubUnitIncludedSash
                            oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsSubUnitIncludedSash
                    End If
                End If
                ' Third glass branch repeats the first for the wood model: visible model and panel
                ' style, IsSlidingDoor, IsSubUnitIncludedSash and a TurnedOff result of false.
                If bFlag = False Then
                    'Q80_Unit_Model = Unit.Model (QV80_Unit_ModelAnswer=Complementary Forgent - Wood, Unit.Glass And Weather.Optional Stiles and Rails = Yes, Unit.Model = Visible)
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    bFlag = ((oUnitInfo_GE.QV80_Unit_ModelAnswer = "Complementary Forgent - Wood" AndAlso IsVisible(oUnitInfo_GE.Q80_Unit_Model)))
                    'Q189_Unit_PanelStyle = Unit.Panel Style (QV189_Unit_PanelStyleAnswer=Specify Stiles and Rails, Unit.Panel Style = Visible)
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    bFlag = (bFlag AndAlso oUnitInfo_GE.QV189_Unit_PanelStyleAnswer = "Specify Stiles and Rails" AndAlso IsVisible(oUnitInfo_GE.Q189_Unit_PanelStyle))
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_IsSlidingDoor = True Then
                            oUnitInfo_GE.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSlidingDoor
                            oUnitInfo_GE.CFNotSet_IsSlidingDoor = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsSlidingDoor
                    End If
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = True Then
                            oUnitInfo_GE.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSubUnitIncludedSash
                            oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsSubUnitIncludedSash
                    End If
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_TurnedOff = True Then
                            oUnitInfo_GE.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'TurnedOff
                            oUnitInfo_GE.CFNotSet_TurnedOff = False
                        End If
                        bFlag = (oUnitInfo_GE.CF_TurnedOff = False)
                    End If
                    'TurnOffComponent.Qty = GlassBasedQty
                End If
                ' Fourth glass branch: a visible "Yes" to Modify Stiles and Rails with the visible
                ' wood model, then IsSlidingDoor and IsSubUnitIncludedSash, with no TurnedOff
                ' check.
                If bFlag = False Then
                    'D190_ModifyStilesandRails = Detail.Modify Stiles and Rails (DV190_ModifyStilesandRailsAnswer=Yes, Detail.Modify Stiles and Rails = Visible)
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    bFlag = (oUnitInfo_GE.DV190_ModifyStilesandRailsAnswer = "Yes" AndAlso IsVisible(oUnitInfo_GE.D190_ModifyStilesandRails))
                    'Q80_Unit_Model = Unit.Model (QV80_Unit_ModelAnswer=Complementary Forgent - Wood, Unit.Glass And Weather.Optional Stiles and Rails = Yes, Unit.Model = Visible)
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    bFlag = (bFlag AndAlso oUnitInfo_GE.QV80_Unit_ModelAnswer = "Complementary Forgent - Wood" AndAlso IsVisible(oUnitInfo_GE.Q80_Unit_Model))
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_IsSlidingDoor = True Then
                            oUnitInfo_GE.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSlidingDoor
                            oUnitInfo_GE.CFNotSet_IsSlidingDoor = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsSlidingDoor
                    End If
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = True Then
                            oUnitInfo_GE.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSubUnitIncludedSash
                            oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsSubUnitIncludedSash
                    End If
                End If
                ' Fifth glass branch has no model test. It needs only the visible panel style,
                ' then IsSlidingDoor, IsSubUnitIncludedSash, IsVistaLuxe and a TurnedOff result of
                ' false.
                If bFlag = False Then
                    'Q189_Unit_PanelStyle = Unit.Panel Style (QV189_Unit_PanelStyleAnswer=Specify Stiles and Rails, Unit.Panel Style = Visible)
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    bFlag = (oUnitInfo_GE.QV189_Unit_PanelStyleAnswer = "Specify Stiles and Rails" AndAlso IsVisible(oUnitInfo_GE.Q189_Unit_PanelStyle))
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_IsSlidingDoor = True Then
                            oUnitInfo_GE.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSlidingDoor
                            oUnitInfo_GE.CFNotSet_IsSlidingDoor = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsSlidingDoor
                    End If
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = True Then
                            oUnitInfo_GE.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSubUnitIncludedSash
                            oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsSubUnitIncludedSash
                    End If
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        ' At glass level, IsVistaLuxe is reached only by the two model-independent
                        ' branches and is stored on the glass info, not the unit info.
                        If oUnitInfo_GE.CFNotSet_IsVistaLuxe = True Then
                            oUnitInfo_GE.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsVistaLuxe
                            oUnitInfo_GE.CFNotSet_IsVistaLuxe = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsVistaLuxe
                    End If
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        ' The TurnedOff store is shared by the first, third and fifth glass
                        ' branches, so a value found by an earlier branch is reused here.
                        If oUnitInfo_GE.CFNotSet_TurnedOff = True Then
                            oUnitInfo_GE.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'TurnedOff
                            oUnitInfo_GE.CFNotSet_TurnedOff = False
                        End If
                        bFlag = (oUnitInfo_GE.CF_TurnedOff = False)
                    End If
                    'TurnOffComponent.Qty = GlassBasedQty
                End If
                ' Sixth glass branch: a visible "Yes" to Modify Stiles and Rails alone, then
                ' IsSlidingDoor, IsSubUnitIncludedSash and IsVistaLuxe. Take a glass entry whose
                ' model is neither Garden-Aire nor wood, with that answer set and all three
                ' conditions true but TurnedOff true. It fails the fifth branch on TurnedOff and
                ' passes here.
                If bFlag = False Then
                    'D190_ModifyStilesandRails = Detail.Modify Stiles and Rails (DV190_ModifyStilesandRailsAnswer=Yes, Detail.Modify Stiles and Rails = Visible)
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    bFlag = (oUnitInfo_GE.DV190_ModifyStilesandRailsAnswer = "Yes" AndAlso IsVisible(oUnitInfo_GE.D190_ModifyStilesandRails))
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_IsSlidingDoor = True Then
                            oUnitInfo_GE.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSlidingDoor
                            oUnitInfo_GE.CFNotSet_IsSlidingDoor = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsSlidingDoor
                    End If
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = True Then
                            oUnitInfo_GE.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsSubUnitIncludedSash
                            oUnitInfo_GE.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsSubUnitIncludedSash
                    End If
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                    If bFlag = True Then
                        If oUnitInfo_GE.CFNotSet_IsVistaLuxe = True Then
                            oUnitInfo_GE.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPmc_GE, m_iPriceBookID)) 'IsVistaLuxe
                            oUnitInfo_GE.CFNotSet_IsVistaLuxe = False
                        End If
                        bFlag = oUnitInfo_GE.CF_IsVistaLuxe
                    End If
                    'Changestiles.Qty = GlassBasedQty
                    'ShowStilesandRailsX.Qty = GlassBasedQty
                End If
                ' True when any of the six glass branches succeeded. Each glass entry is decided
                ' and priced on its own, so one unit can have some glass entries priced and others
                ' not.
                If bFlag = True Then


                    'Q189_Unit_PanelStyle = Unit.Panel Style (Unit.Panel Style = Visible, QV189_Unit_PanelStyleAnswer=Specify Stiles and Rails)
                    nTotal = CustomValue("ReturnGardenAireStileRailPrice", New CustomPricingValueParam(oPmc_GE, m_iPriceBookID))
                    ' The price comes from a custom value computed on the glass container and
                    ' price book. It is stored as returned, so fCost equals nTotal.
                    fCost = nTotal
                    ' Assigned directly, with no read of the current value, unlike the Wide Stiles
                    ' scaling.
                    oPmc_GE.SetPriceModValue("Special Stiles\Rails", nTotal)
                    ' Logged with the glass index j and SubUnitTypes.Glass, so the entry points at
                    ' the sub-unit. The "=" symbol matches the direct assignment, and 87511
                    ' identifies the rule.
                    AddPricingHistory("Special Stiles\Rails", nTotal, i, j, SubUnitTypes.Glass, -1, "=", 87511, fCost, False)
                End If
            Next

            'Q77_HardwareAccessories_StormWindowCombination = St\SC Combination (QV77_HardwareAccessories_StormWindowCombinationAnswer=Yes, Estimates.St\SC Combination = Visible)
            'Combo.Qty = Quantity
            bFlag = (oUnitInfo.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(oUnitInfo.Q77_HardwareAccessories_StormWindowCombination))
            ' The flag is reassigned again, so glass results do not affect the Combo rule. The
            ' storm-window combination answer is checked first, and the IsLooseCombination
            ' condition is evaluated only when that answer is not a visible "Yes". A unit with the
            ' answer set therefore never runs the condition.
            If bFlag = False Then
                ' Uses the same store as the other unit conditions, so IsLooseCombination runs at
                ' most once per unit info across repeated passes.
                If oUnitInfo.CFNotSet_IsLooseCombination = True Then
                    oUnitInfo.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(oPmc, m_iPriceBookID)) 'IsLooseCombination
                    oUnitInfo.CFNotSet_IsLooseCombination = False
                End If
                ' Either path gives Combo. For example, an answer of "No" with IsLooseCombination
                ' true still sets the Combo price.
                bFlag = oUnitInfo.CF_IsLooseCombination
            End If
            'Combo.Qty = Quantity
            If bFlag = True Then


                'Combo.Qty
                nTotal = CustomValue("ReturnComboPrice", New CustomPricingValueParam(oPmc, m_iPriceBookID))
                ' The combo price is a custom value computed from the unit's container. fCost is a
                ' copy of it, so the logged cost and value are equal.
                fCost = nTotal
                ' The unit-level "Combo" modifier is assigned directly, without reading its
                ' current value.
                oPmc.SetPriceModValue("Combo", nTotal)
                ' Logged as a unit-level assignment with no sub-unit and rule 86997, using the
                ' same unit index as the Wide Stiles entry for this unit.
                AddPricingHistory("Combo", nTotal, i, -1, SubUnitTypes.NotSet, -1, "=", 86997, fCost, False)
                'End TotalField.Set


            End If
        Next


    End Sub
#End Region
#End Region
#End Region
End Class
