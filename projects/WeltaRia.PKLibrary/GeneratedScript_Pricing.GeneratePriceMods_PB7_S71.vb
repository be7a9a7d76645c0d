' Applies a set of 2017 price modifiers to each window in one pass: unit non-standard size, square
' and custom glazing bead, non-standard sash height, non-standard frame height and non-standard
' screen size. For each window it takes that window's unit container from m_lUnitPriceMods and
' walks its glass and panel sub-unit containers in step with the matching info arrays. Each rule
' gates on questionnaire answers, IsVisible checks and named custom conditions, then writes a
' value and logs it through AddPricingHistory. Custom condition results are cached on the window,
' glass and panel info objects through paired CF_ and CFNotSet_ fields, so a condition shared by
' several rules is evaluated at most once per object. Most rules assign with "=" and replace what
' the container held, while Non-Standard Size adds to it.
Option Strict Off
Option Explicit On

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Works on unit containers taken from m_lUnitPriceMods and on their sub-unit containers. It
    ''' returns nothing; all results live in those containers and in the pricing history.
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed by window position and need at least
    ''' iWindowCount entries, and lWsInfos needs at least iWindowsetCount.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S71(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' QAValue holds the charge produced by the rule itself before any accumulation. It is
        ' passed to AddPricingHistory next to the stored value; the two differ only for
        ' Non-Standard Size, where the stored value includes what the container already held.
        Dim QAValue As Single
        Dim PriceModValue As Single
        Dim GrilleInfo As GrilleAppInfo_PB7
        Dim QA_Loading_LookupValue_MultKey As String
        Dim LookupKey As String
        Dim AttributeColumn As String
        Dim Multiplier As Single
        ' PMC is the unit-level container for the current window. PMSub is reused for whichever
        ' glass or panel sub-unit container is being priced.
        Dim PMC As PriceModContainer
        ' bApplyCharge is shared by every rule. Each rule starts with a plain assignment to it, so
        ' no rule's outcome carries over into the next rule's test.
        Dim bApplyCharge As Boolean
        Dim PMSub As PriceModContainer
        Dim winfo As WindowInfo_PB7
        ' theWindowSet is declared outside the window loop and is not reset per window. When no
        ' set contains the current window, it keeps the set found for an earlier window, or
        ' Nothing if none was ever found.
        Dim theWindowSet As WindowSetInfo_PB7 = Nothing
        ' With iWindowCount of zero the loop body never runs and no modifier or history entry is
        ' written.
        For iWinCtr As Integer = 0 To iWindowCount - 1

            ' The container, window info and grille info for one window share the same index, so
            ' the three arrays must be in the same window order.
            PMC = m_lUnitPriceMods(iWinCtr)
            winfo = lWinInfos(iWinCtr)
            GrilleInfo = lGaInfos(iWinCtr)

            ' A linear scan that stops at the first window set whose Windows collection contains
            ' this window's oWindow. If a window belongs to several sets, the lowest-indexed one
            ' wins.
            For iWsCtr As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWsCtr).windowSet.Windows.Contains(winfo.oWindow) Then
                    theWindowSet = lWsInfos(iWsCtr)
                    Exit For
                End If
            Next iWsCtr

            'Rule: Unit - Non-Standard Size 2017

            bApplyCharge = winfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            ' Each later step runs only if every earlier step passed, so custom conditions further
            ' down the chain are never evaluated for a window that already failed. For this rule
            ' the window must be answered "Oversized" and pass IsCasement, IsCustomSizeUnit,
            ' IsVistaLuxe, RunNewCSBase and UseFormulaBasedPricing, in that order.
            If bApplyCharge Then
                ' This is the cache pattern used throughout the method: while CFNotSet_ is True,
                ' CustomCondition is called and its result stored in CF_, and the flag is cleared.
                ' Every later rule asking the same question for this window then reads CF_ without
                ' calling CustomCondition again.
                If winfo.CFNotSet_IsCasement Then
                    winfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsCasement = False
                End If
                bApplyCharge = winfo.CF_IsCasement
            End If
            If bApplyCharge Then
                If winfo.CFNotSet_IsCustomSizeUnit Then
                    winfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsCustomSizeUnit = False
                End If
                bApplyCharge = winfo.CF_IsCustomSizeUnit
            End If
            If bApplyCharge Then
                If winfo.CFNotSet_IsVistaLuxe Then
                    winfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsVistaLuxe = False
                End If
                bApplyCharge = winfo.CF_IsVistaLuxe
            End If
            If bApplyCharge Then
                If winfo.CFNotSet_RunNewCSBase Then
                    winfo.CF_RunNewCSBase = CustomCondition("RunNewCSBase", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_RunNewCSBase = False
                End If
                bApplyCharge = winfo.CF_RunNewCSBase
            End If
            If bApplyCharge Then
                If winfo.CFNotSet_UseFormulaBasedPricing Then
                    winfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_UseFormulaBasedPricing = False
                End If
                bApplyCharge = winfo.CF_UseFormulaBasedPricing
            End If
            ' The Non-Standard Size charge comes from the custom formula
            ' "ReturnNonStandardSizeChargeByFormula", evaluated against the unit container and
            ' price book.
            If bApplyCharge Then
                PriceModValue = CustomValue("ReturnNonStandardSizeChargeByFormula", New CustomPricingValueParam(PMC, m_iPriceBookID))
                QAValue = PriceModValue
                ' This is the only rule here that adds to the existing modifier instead of
                ' replacing it. For example, if the container already holds 25 and the formula
                ' returns 40, the stored value becomes 65, QAValue stays 40, and the history
                ' records the "+" operator.
                PriceModValue += PMC.GetPriceModValue("Non-Standard Size")
                PMC.SetPriceModValue("Non-Standard Size", PriceModValue)
                ' The history call receives the modifier name, the stored value, the window index,
                ' -1 with SubUnitTypes.None for a unit-level entry, another -1, the operator, the
                ' rule id, QAValue and False.
                AddPricingHistory("Non-Standard Size", _
                                  PriceModValue, iWinCtr, -1, SubUnitTypes.None, -1, "+", _
                                  86489, QAValue, False)
            End If


            'Start - Square Glazing Bead per sash charge 2017  Ruleid: 85145

            For iGlassCtr As Integer = 0 To PMC.lSubUnits(SubUnitTypes.Glass).Count - 1
                ' The glass sub-unit list of the container drives the loop. lGlassInfos(iWinCtr)
                ' must hold a matching entry at each position, or the indexing on the next line
                ' raises an IndexOutOfRangeException.
                PMSub = PMC.lSubUnits(SubUnitTypes.Glass)(iGlassCtr)
                Dim glassInfo As GlassInfo_PB7 = lGlassInfos(iWinCtr)(iGlassCtr)

                ' First branch: series ID other than 39, a visible model answer other than
                ' "Craftsman", and a visible "Square (S4S)" glazing bead answer. It then requires
                ' a non-corner section that is an exterior door with an included sash.
                bApplyCharge = (glassInfo.iSeriesID <> 39 AndAlso glassInfo.QV80_Unit_ModelAnswer <> "Craftsman" AndAlso IsVisible(glassInfo.Q80_Unit_Model))
                If bApplyCharge Then bApplyCharge = (glassInfo.QV82_Glass_GlazingBeadAnswer = "Square (S4S)" AndAlso IsVisible(glassInfo.Q82_Glass_GlazingBead))
                If bApplyCharge Then
                    If glassInfo.CFNotSet_IsCornerSection Then
                        ' Glass conditions are built from the sub-unit container PMSub and cached
                        ' on glassInfo. They are kept separately from the unit-level caches on
                        ' winfo, even where the condition name is the same.
                        glassInfo.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(PMSub, m_iPriceBookID))
                        glassInfo.CFNotSet_IsCornerSection = False
                    End If
                    bApplyCharge = (Not glassInfo.CF_IsCornerSection)
                End If
                If bApplyCharge Then
                    If glassInfo.CFNotSet_IsExteriorDoor Then
                        glassInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMSub, m_iPriceBookID))
                        glassInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bApplyCharge = glassInfo.CF_IsExteriorDoor
                End If
                If bApplyCharge Then
                    If glassInfo.CFNotSet_IsSubUnitIncludedSash Then
                        glassInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMSub, m_iPriceBookID))
                        glassInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bApplyCharge = glassInfo.CF_IsSubUnitIncludedSash
                End If

                ' Fallback branch, tried only when the first branch fails. It drops the model and
                ' corner-section checks and instead requires a glass that is not an exterior door,
                ' still with series ID other than 39, a visible square bead and an included sash.
                If Not bApplyCharge Then
                    bApplyCharge = (glassInfo.iSeriesID <> 39 AndAlso glassInfo.QV82_Glass_GlazingBeadAnswer = "Square (S4S)" AndAlso IsVisible(glassInfo.Q82_Glass_GlazingBead))
                    If bApplyCharge Then
                        ' If the first branch already evaluated IsExteriorDoor for this glass, the
                        ' cached result is reused here.
                        If glassInfo.CFNotSet_IsExteriorDoor Then
                            glassInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMSub, m_iPriceBookID))
                            glassInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bApplyCharge = (Not glassInfo.CF_IsExteriorDoor)
                    End If
                    If bApplyCharge Then
                        If glassInfo.CFNotSet_IsSubUnitIncludedSash Then
                            glassInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMSub, m_iPriceBookID))
                            glassInfo.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bApplyCharge = glassInfo.CF_IsSubUnitIncludedSash
                    End If
                End If

                ' The two branches share one charge, looked up from the pricing attribute table
                ' rather than computed by formula.
                If bApplyCharge Then

                    ' The glass's pricing lookup answer serves as the key into the lookup table.
                    QA_Loading_LookupValue_MultKey = glassInfo.QV83_Unit_PricingLookupAnswer
                    AttributeColumn = String.Empty
                    LookupKey = "Glazing Bead - Square S4S per sash charge 2017"

                    ' The lookup receives the fixed lookup name, the literal "0", the glass lookup
                    ' answer, an empty attribute column and the price book. Its result is stored
                    ' unchanged as the modifier value.
                    Multiplier = DataAccess.LookupPricingAttr(LookupKey, "0", QA_Loading_LookupValue_MultKey, AttributeColumn, m_iPriceBookID)
                    QAValue = Multiplier
                    ' Assigned with "=", so any earlier "Square Glazing Bead" value on this
                    ' sub-unit is replaced.
                    PMSub.SetPriceModValue("Square Glazing Bead", Multiplier)
                    AddPricingHistory("Square Glazing Bead", Multiplier, iWinCtr, iGlassCtr, SubUnitTypes.Glass, -1, "=", 85145, QAValue, False)
                End If

            Next iGlassCtr

            'End - Square Glazing Bead per sash charge 2017


            'Begin - Square Fixed Panel Glazing Bead per sash charge 2017

            For iPanelCtr As Integer = 0 To PMC.lSubUnits(SubUnitTypes.Panel).Count - 1
                ' Panels follow the same alignment rule as glass: the container's panel list
                ' drives the loop, and lWoodPanelInfos(iWinCtr) must have a matching entry at each
                ' position.
                PMSub = PMC.lSubUnits(SubUnitTypes.Panel)(iPanelCtr)
                Dim panelInfo As WoodPanelInfo_PB7 = lWoodPanelInfos(iWinCtr)(iPanelCtr)

                ' First branch: a visible "Square (S4S)" fixed-panel glazing bead answer with an
                ' included sash.
                bApplyCharge = (panelInfo.QV85_Unit_FixedPanelGlazingBeadAnswer = "Square (S4S)" AndAlso IsVisible(panelInfo.Q85_Unit_FixedPanelGlazingBead))
                If bApplyCharge Then
                    If panelInfo.CFNotSet_IsSubUnitIncludedSash Then
                        panelInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMSub, m_iPriceBookID))
                        panelInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bApplyCharge = panelInfo.CF_IsSubUnitIncludedSash
                End If

                ' Fallback branch: the panel's glass glazing bead answer is square and visible,
                ' again with an included sash. The IsSubUnitIncludedSash result computed in the
                ' first branch is reused from the panel's cache.
                If Not bApplyCharge Then
                    bApplyCharge = (panelInfo.QV87_Glass_GlazingBeadAnswer = "Square (S4S)" AndAlso IsVisible(panelInfo.Q87_Glass_GlazingBead))
                    If bApplyCharge Then
                        If panelInfo.CFNotSet_IsSubUnitIncludedSash Then
                            panelInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMSub, m_iPriceBookID))
                            panelInfo.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bApplyCharge = panelInfo.CF_IsSubUnitIncludedSash

                    End If
                End If

                If bApplyCharge Then

                    ' The panel's own pricing lookup answer is the lookup key. The lookup name is
                    ' the same one the glass rule uses, so the two differ only by key value.
                    QA_Loading_LookupValue_MultKey = panelInfo.QV88_Unit_PricingLookupAnswer
                    AttributeColumn = String.Empty
                    LookupKey = "Glazing Bead - Square S4S per sash charge 2017"

                    Multiplier = DataAccess.LookupPricingAttr(LookupKey, "0", QA_Loading_LookupValue_MultKey, AttributeColumn, m_iPriceBookID)
                    QAValue = Multiplier
                    ' The panel charge is stored under its own modifier name and logged with the
                    ' panel index and SubUnitTypes.Panel, so it never overwrites the glass-level
                    ' "Square Glazing Bead".
                    PMSub.SetPriceModValue("Square Fixed Panel Glazing Bead", Multiplier)
                    AddPricingHistory("Square Fixed Panel Glazing Bead", Multiplier, iWinCtr, iPanelCtr, SubUnitTypes.Panel, -1, "=", 85146, QAValue, False)
                End If

            Next iPanelCtr

            'End - Square Fixed Panel Glazing Bead per sash charge 2017

            'Square Glazing Bead by formula minus match charge 2017

            For iGlassCtr As Integer = 0 To PMC.lSubUnits(SubUnitTypes.Glass).Count - 1
                ' This second pass over the glass sub-units runs after the first one, so
                ' IsCornerSection, IsExteriorDoor and IsSubUnitIncludedSash are often already
                ' cached on glassInfo.
                PMSub = PMC.lSubUnits(SubUnitTypes.Glass)(iGlassCtr)
                Dim glassInfo As GlassInfo_PB7 = lGlassInfos(iWinCtr)(iGlassCtr)

                ' This rule requires a corner section that is an exterior door. The first glass
                ' pass needed either a non-corner exterior door or a non-exterior door, so for any
                ' one glass at most one of the two passes writes "Square Glazing Bead".
                bApplyCharge = (glassInfo.QV82_Glass_GlazingBeadAnswer = "Square (S4S)" AndAlso IsVisible(glassInfo.Q82_Glass_GlazingBead))
                If bApplyCharge Then
                    If glassInfo.CFNotSet_IsCornerSection Then
                        glassInfo.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(PMSub, m_iPriceBookID))
                        glassInfo.CFNotSet_IsCornerSection = False
                    End If
                    bApplyCharge = glassInfo.CF_IsCornerSection
                End If
                If bApplyCharge Then
                    If glassInfo.CFNotSet_IsExteriorDoor Then
                        glassInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(PMSub, m_iPriceBookID))
                        glassInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bApplyCharge = glassInfo.CF_IsExteriorDoor
                End If
                If bApplyCharge Then
                    If glassInfo.CFNotSet_IsSubUnitIncludedSash Then
                        glassInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMSub, m_iPriceBookID))
                        glassInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bApplyCharge = glassInfo.CF_IsSubUnitIncludedSash
                End If

                If bApplyCharge Then
                    'Rule: Square Glazing Bead by formula minus match charge 2017
                    PriceModValue = CustomValue("ReturnGlazingBeadPrice", New CustomPricingValueParam(PMSub, m_iPriceBookID))
                    QAValue = PriceModValue
                    PMSub.SetPriceModValue("Square Glazing Bead", PriceModValue)
                    AddPricingHistory("Square Glazing Bead", PriceModValue, iWinCtr, iGlassCtr, SubUnitTypes.Glass, -1, "=", 85147, QAValue, False)
                End If

                'Rule: Custom Glazing Bead Add-on 2017
                bApplyCharge = (glassInfo.QV82_Glass_GlazingBeadAnswer = "Custom" AndAlso IsVisible(glassInfo.Q82_Glass_GlazingBead))
                ' This rule is independent of the square-bead rules. Because it needs the bead
                ' answer "Custom" rather than "Square (S4S)", a glass never receives both a square
                ' and a custom bead charge from this method.
                If bApplyCharge Then
                    'Rule: Custom Glazing Bead Add-on 2017
                    PriceModValue = CustomValue("ReturnCustomGlazingBeadAddonPrice", New CustomPricingValueParam(PMSub, m_iPriceBookID))
                    QAValue = PriceModValue
                    PMSub.SetPriceModValue("Custom Glazing Bead", PriceModValue)
                    AddPricingHistory("Custom Glazing Bead", PriceModValue, iWinCtr, iGlassCtr, SubUnitTypes.Glass, -1, "=", 85148, QAValue, False)
                End If
            Next
            'Rule: Unit - Non-Standard Frame/Sash Height 2017

            bApplyCharge = (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model))
            bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model))
            bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
            ' First of five alternative paths for the sash height charge, each tried only if all
            ' earlier ones failed: custom height unit, DH group, included sash.
            If bApplyCharge Then
                If winfo.CFNotSet_IsCustomHeightUnit Then
                    winfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsCustomHeightUnit = False
                End If
                bApplyCharge = winfo.CF_IsCustomHeightUnit
            End If
            If bApplyCharge Then
                If winfo.CFNotSet_IsDHGroup Then
                    winfo.CF_IsDHGroup = CustomCondition("IsDHGroup", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsDHGroup = False
                End If
                bApplyCharge = winfo.CF_IsDHGroup
            End If
            If bApplyCharge Then
                If winfo.CFNotSet_IsSubUnitIncludedSash Then
                    winfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bApplyCharge = winfo.CF_IsSubUnitIncludedSash
            End If

            ' Second path: the same split and model filter with the three models checked in a
            ' different order, then custom height unit, SH group and included sash.
            If Not bApplyCharge Then
                bApplyCharge = winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model)
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model))
                If bApplyCharge Then
                    If winfo.CFNotSet_IsCustomHeightUnit Then
                        winfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bApplyCharge = winfo.CF_IsCustomHeightUnit
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSHGroup Then
                        winfo.CF_IsSHGroup = CustomCondition("IsSHGroup", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSHGroup = False
                    End If
                    bApplyCharge = winfo.CF_IsSHGroup
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSubUnitIncludedSash Then
                        winfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bApplyCharge = winfo.CF_IsSubUnitIncludedSash
                End If
            End If

            ' Third path: the split must be exactly "Custom", which also rules out "Even". It
            ' needs only DH group and included sash, with no custom-height condition.
            If Not bApplyCharge Then
                bApplyCharge = winfo.DV75_SashSplitAnswer = "Custom" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model)
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer = "Custom" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer = "Custom" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model))
                If bApplyCharge Then
                    If winfo.CFNotSet_IsDHGroup Then
                        winfo.CF_IsDHGroup = CustomCondition("IsDHGroup", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsDHGroup = False
                    End If
                    bApplyCharge = winfo.CF_IsDHGroup
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSubUnitIncludedSash Then
                        winfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bApplyCharge = winfo.CF_IsSubUnitIncludedSash
                End If
            End If

            ' Fourth path: a "Custom" split with SH group and included sash, again without the
            ' custom-height condition.
            If Not bApplyCharge Then
                bApplyCharge = winfo.DV75_SashSplitAnswer = "Custom" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model)
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer = "Custom" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model))
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer = "Custom" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSHGroup Then
                        winfo.CF_IsSHGroup = CustomCondition("IsSHGroup", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSHGroup = False
                    End If
                    bApplyCharge = winfo.CF_IsSHGroup
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSubUnitIncludedSash Then
                        winfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bApplyCharge = winfo.CF_IsSubUnitIncludedSash
                End If
            End If

            ' Fifth path: a non-"Even" split with the model filter, then custom height unit,
            ' IsSashKit, included sash and TurnedOff, all of which must hold.
            If Not bApplyCharge Then
                bApplyCharge = winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model)
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model))
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
                If bApplyCharge Then
                    If winfo.CFNotSet_IsCustomHeightUnit Then
                        winfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bApplyCharge = winfo.CF_IsCustomHeightUnit
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSashKit Then
                        winfo.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSashKit = False
                    End If
                    bApplyCharge = winfo.CF_IsSashKit
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSubUnitIncludedSash Then
                        winfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bApplyCharge = winfo.CF_IsSubUnitIncludedSash
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_TurnedOff Then
                        winfo.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_TurnedOff = False
                    End If
                    bApplyCharge = winfo.CF_TurnedOff
                End If
            End If
            ' Any of the five paths leads to the same "ReturnCottageStyleNonStdSashAdd" value,
            ' assigned with "=" under rule 85149.
            If bApplyCharge Then

                PriceModValue = CustomValue("ReturnCottageStyleNonStdSashAdd", New CustomPricingValueParam(PMC, m_iPriceBookID))

                QAValue = PriceModValue
                PMC.SetPriceModValue("Non-Standard Sash Height", PriceModValue)
                AddPricingHistory("Non-Standard Sash Height", _
                                  PriceModValue, iWinCtr, -1, SubUnitTypes.None, -1, "=", _
                                  85149, QAValue, False)
            End If

            ' The frame height rule applies the same split and model filter, then DH group, custom
            ' height unit and IsSubUnitIncludedFrame. Included frame replaces the included-sash
            ' condition used by the sash rule.
            bApplyCharge = winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model)
            bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model))
            bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
            If bApplyCharge Then
                If winfo.CFNotSet_IsDHGroup Then
                    winfo.CF_IsDHGroup = CustomCondition("IsDHGroup", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsDHGroup = False
                End If
                bApplyCharge = winfo.CF_IsDHGroup
            End If
            If bApplyCharge Then
                If winfo.CFNotSet_IsCustomHeightUnit Then
                    winfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsCustomHeightUnit = False
                End If
                bApplyCharge = winfo.CF_IsCustomHeightUnit
            End If
            If bApplyCharge Then
                ' IsSubUnitIncludedFrame has its own cache pair on winfo and is first evaluated
                ' here if no earlier rule asked for it.
                If winfo.CFNotSet_IsSubUnitIncludedFrame Then
                    winfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bApplyCharge = winfo.CF_IsSubUnitIncludedFrame
            End If

            ' Alternative frame path: the same filter with SH group, custom height unit and
            ' included frame.
            If Not bApplyCharge Then
                bApplyCharge = winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model)
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model))
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSHGroup Then
                        winfo.CF_IsSHGroup = CustomCondition("IsSHGroup", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSHGroup = False
                    End If
                    bApplyCharge = winfo.CF_IsSHGroup
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_IsCustomHeightUnit Then
                        winfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bApplyCharge = winfo.CF_IsCustomHeightUnit
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSubUnitIncludedFrame Then
                        winfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bApplyCharge = winfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Either frame path leads to the "ReturnCottageStyleNonStdFrameAdd" value, assigned to
            ' the unit container with "=" under rule 85150.
            If bApplyCharge Then

                PriceModValue = CustomValue("ReturnCottageStyleNonStdFrameAdd", New CustomPricingValueParam(PMC, m_iPriceBookID))

                QAValue = PriceModValue
                PMC.SetPriceModValue("Non-Standard Frame Height", PriceModValue)
                AddPricingHistory("Non-Standard Frame Height", _
                                  PriceModValue, iWinCtr, -1, SubUnitTypes.None, -1, "=", _
                                  85150, QAValue, False)
            End If

            'Rule: Unit - Non-Standard Screen Size 2017

            bApplyCharge = winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model)
            bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model))
            bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
            bApplyCharge = bApplyCharge AndAlso (winfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen" AndAlso IsVisible(winfo.Q67_HardwareAccessories_Screen))
            ' The DH path of the screen rules checks IsCustomSizeUnit, while the SH path below
            ' checks IsCustomHeightUnit.
            If bApplyCharge Then
                If winfo.CFNotSet_IsCustomSizeUnit Then
                    winfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsCustomSizeUnit = False
                End If
                bApplyCharge = winfo.CF_IsCustomSizeUnit
            End If
            If bApplyCharge Then
                If winfo.CFNotSet_IsDHGroup Then
                    winfo.CF_IsDHGroup = CustomCondition("IsDHGroup", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsDHGroup = False
                End If
                bApplyCharge = winfo.CF_IsDHGroup
            End If
            ' The SH fallback repeats the whole filter, including the full-screen check, before
            ' testing SH group and custom height unit.
            If Not bApplyCharge Then
                bApplyCharge = winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model)
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model))
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
                bApplyCharge = bApplyCharge AndAlso (winfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen" AndAlso IsVisible(winfo.Q67_HardwareAccessories_Screen))
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSHGroup Then
                        winfo.CF_IsSHGroup = CustomCondition("IsSHGroup", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSHGroup = False
                    End If
                    bApplyCharge = winfo.CF_IsSHGroup
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_IsCustomHeightUnit Then
                        winfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bApplyCharge = winfo.CF_IsCustomHeightUnit
                End If
            End If
            ' The full screen charge is the whole "ReturnCottageStyleNonStdScreenAdd" value under
            ' rule 85151.
            If bApplyCharge Then

                PriceModValue = CustomValue("ReturnCottageStyleNonStdScreenAdd", New CustomPricingValueParam(PMC, m_iPriceBookID))

                QAValue = PriceModValue
                PMC.SetPriceModValue("Non-Standard Screen Size", PriceModValue)
                AddPricingHistory("Non-Standard Screen Size", _
                                  PriceModValue, iWinCtr, -1, SubUnitTypes.None, -1, "=", _
                                  85151, QAValue, False)
            End If

            ' The half screen rule has the same structure as the full screen rule but requires a
            ' visible "Half Screen" answer. Since the screen answer cannot be both, at most one of
            ' the two screen rules writes for a window.
            bApplyCharge = winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model)
            bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model))
            bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
            bApplyCharge = bApplyCharge AndAlso (winfo.QV67_HardwareAccessories_ScreenAnswer = "Half Screen" AndAlso IsVisible(winfo.Q67_HardwareAccessories_Screen))
            If bApplyCharge Then
                If winfo.CFNotSet_IsCustomSizeUnit Then
                    winfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsCustomSizeUnit = False
                End If
                bApplyCharge = winfo.CF_IsCustomSizeUnit
            End If
            If bApplyCharge Then
                If winfo.CFNotSet_IsDHGroup Then
                    winfo.CF_IsDHGroup = CustomCondition("IsDHGroup", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                    winfo.CFNotSet_IsDHGroup = False
                End If
                bApplyCharge = winfo.CF_IsDHGroup
            End If
            If Not bApplyCharge Then
                bApplyCharge = winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Magnum" AndAlso IsVisible(winfo.Q35_Unit_Model)
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Majesta" AndAlso IsVisible(winfo.Q35_Unit_Model))
                bApplyCharge = bApplyCharge AndAlso (winfo.DV75_SashSplitAnswer <> "Even" AndAlso IsVisible(winfo.D75_SashSplit) AndAlso winfo.QV35_Unit_ModelAnswer <> "Old World Classic" AndAlso IsVisible(winfo.Q35_Unit_Model))
                bApplyCharge = bApplyCharge AndAlso (winfo.QV67_HardwareAccessories_ScreenAnswer = "Half Screen" AndAlso IsVisible(winfo.Q67_HardwareAccessories_Screen))
                ' In this SH path custom height is tested before SH group, the reverse of the
                ' full-screen SH path. Both orders must pass to charge; the order only decides
                ' which condition is evaluated and cached first.
                If bApplyCharge Then
                    If winfo.CFNotSet_IsCustomHeightUnit Then
                        winfo.CF_IsCustomHeightUnit = CustomCondition("IsCustomHeightUnit", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsCustomHeightUnit = False
                    End If
                    bApplyCharge = winfo.CF_IsCustomHeightUnit
                End If
                If bApplyCharge Then
                    If winfo.CFNotSet_IsSHGroup Then
                        winfo.CF_IsSHGroup = CustomCondition("IsSHGroup", New CustomPricingConditionParam(PMC, m_iPriceBookID))
                        winfo.CFNotSet_IsSHGroup = False
                    End If
                    bApplyCharge = winfo.CF_IsSHGroup
                End If
            End If
            If bApplyCharge Then

                PriceModValue = CustomValue("ReturnCottageStyleNonStdScreenAdd", New CustomPricingValueParam(PMC, m_iPriceBookID))
                ' The half screen charge is half the full-screen formula value. For example, a
                ' formula result of 80 is stored as 40, and QAValue records 40 as well.
                PriceModValue *= 0.5F
                QAValue = PriceModValue
                ' This write uses the same modifier name as the full screen rule, assigned with
                ' "=", and is logged under rule 85152.
                PMC.SetPriceModValue("Non-Standard Screen Size", PriceModValue)
                AddPricingHistory("Non-Standard Screen Size", _
                                  PriceModValue, iWinCtr, -1, SubUnitTypes.None, -1, "=", _
                                  85152, QAValue, False)
            End If
        Next iWinCtr

    End Sub

End Class
