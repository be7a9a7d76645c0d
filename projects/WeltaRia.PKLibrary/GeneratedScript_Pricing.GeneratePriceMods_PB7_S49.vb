' Computes the component-part price modifiers in three passes. A first loop over the windows sets
' per-unit "Component Part Price" and "Custom WoodPart Profile" values. A middle section uses the
' first window to set the order-level "Extension Jamb Loose" and "Kerf Jamb" values, and a second
' loop sets per-unit backband and backbevel values. Each rule is a chain of yes/no tests held in
' bFPM, and named conditions from CustomCondition are cached behind a CFNotSet_ flag on the window
' (or on wrapProps for order-level rules), so later rules reuse them without calling
' CustomCondition again. When a rule holds, CustomValue or a pricing-attribute lookup supplies the
' amount, SetPriceModValue stores it and AddPricingHistory logs it. The quantity rule reads back
' the "Extension Jamb Loose" value stored by the rule before it, so the middle blocks depend on
' the order shown.
Option Strict Off
Option Explicit On

Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " Component Parts (part 49) "
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S49(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
                                ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, _
                                ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, _
                                ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' _value carries the amount being stored; _originalValue is what AddPricingHistory
        ' receives as the original figure, equal to _value in every rule except the quantity rule,
        ' where it holds the quantity before multiplication.
        Dim _value As Single, _originalValue As Single
        Dim wni As WindowSetInfo_PB7 = Nothing
        Dim oWindow As WindowInfo_PB7, oGrille As GrilleAppInfo_PB7
        Dim oUPriceMods As PriceModContainer
        Dim sAttr, sAttr1, sAttr2 As String
        ' bFPM is the running result of the current rule; each rule below begins by overwriting
        ' it, so no rule inherits a result from the previous one except within the six-group chain
        ' at the top of the first loop.
        Dim bFPM As Boolean
        ' m_lUnitPriceMods, lWinInfos and lGaInfos are parallel arrays, so entry i of each must
        ' describe the same unit and each needs at least iWindowCount entries; with iWindowCount =
        ' 0 this loop body never runs.
        For i As Integer = 0 To iWindowCount - 1
            oUPriceMods = m_lUnitPriceMods(i)
            oWindow = lWinInfos(i)
            oGrille = lGaInfos(i)
            ' Takes the first window set whose Windows collection contains this window's oWindow;
            ' if no set matches, wni keeps the set found for an earlier window, or Nothing on the
            ' first pass.
            For w As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(w).windowSet.Windows.Contains(oWindow.oWindow) Then
                    wni = lWsInfos(w)
                    Exit For
                End If
            Next
            ' Component Parts
            If oWindow.CFNotSet_IsComponentPartsFrameComponents Then
                oWindow.CF_IsComponentPartsFrameComponents = CustomCondition("IsComponentPartsFrameComponents", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                oWindow.CFNotSet_IsComponentPartsFrameComponents = False
            End If
            bFPM = oWindow.CF_IsComponentPartsFrameComponents
            ' First group of an OR chain: frame components AND sub-unit included AND not vinyl.
            ' Each later "If Not bFPM" group runs only when every earlier group failed, so after
            ' one group succeeds the rest and their condition evaluations are skipped. Example: a
            ' non-vinyl unit with sash components and sub-unit included fails this group, passes
            ' the sash group, and never evaluates the casing or stops conditions here.
            If bFPM Then
                If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
            End If
            If bFPM Then
                If oWindow.CFNotSet_IsVinyl Then
                    oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsVinyl = False
                End If
                bFPM = Not oWindow.CF_IsVinyl
            End If
            ' Second group: sash components AND sub-unit included AND not vinyl; when the first
            ' group already evaluated IsSubUnitIncludedComponentParts or IsVinyl, their cached
            ' values are reused here.
            If Not bFPM Then
                If oWindow.CFNotSet_IsComponentPartsSashComponents Then
                    oWindow.CF_IsComponentPartsSashComponents = CustomCondition("IsComponentPartsSashComponents", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsSashComponents = False
                End If
                bFPM = oWindow.CF_IsComponentPartsSashComponents
                If bFPM Then
                    If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                        oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                        oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
                End If
                If bFPM Then
                    If oWindow.CFNotSet_IsVinyl Then
                        oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                        oWindow.CFNotSet_IsVinyl = False
                    End If
                    bFPM = Not oWindow.CF_IsVinyl
                End If
            End If
            ' Third group: exterior casing, with the same sub-unit-included and not-vinyl tail.
            If Not bFPM Then
                If oWindow.CFNotSet_IsComponentPartsExtCasing Then
                    oWindow.CF_IsComponentPartsExtCasing = CustomCondition("IsComponentPartsExtCasing", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsExtCasing = False
                End If
                bFPM = oWindow.CF_IsComponentPartsExtCasing
                If bFPM Then
                    If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                        oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                        oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
                End If
                If bFPM Then
                    If oWindow.CFNotSet_IsVinyl Then
                        oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                        oWindow.CFNotSet_IsVinyl = False
                    End If
                    bFPM = Not oWindow.CF_IsVinyl
                End If
            End If
            ' Fourth group: interior casing, same tail.
            If Not bFPM Then
                If oWindow.CFNotSet_IsComponentPartsIntCasing Then
                    oWindow.CF_IsComponentPartsIntCasing = CustomCondition("IsComponentPartsIntCasing", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsIntCasing = False
                End If
                bFPM = oWindow.CF_IsComponentPartsIntCasing
                If bFPM Then
                    If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                        oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                        oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
                End If
                If bFPM Then
                    If oWindow.CFNotSet_IsVinyl Then
                        oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                        oWindow.CFNotSet_IsVinyl = False
                    End If
                    bFPM = Not oWindow.CF_IsVinyl
                End If
            End If
            ' Fifth group: stops operator cover, same tail.
            If Not bFPM Then
                If oWindow.CFNotSet_IsComponentPartsStopsOperatorCover Then
                    oWindow.CF_IsComponentPartsStopsOperatorCover = CustomCondition("IsComponentPartsStopsOperatorCover", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsStopsOperatorCover = False
                End If
                bFPM = oWindow.CF_IsComponentPartsStopsOperatorCover
                If bFPM Then
                    If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                        oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                        oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
                End If
                If bFPM Then
                    If oWindow.CFNotSet_IsVinyl Then
                        oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                        oWindow.CFNotSet_IsVinyl = False
                    End If
                    bFPM = Not oWindow.CF_IsVinyl
                End If
            End If
            ' Sixth and last group: stops, same tail; a vinyl unit fails every group at the vinyl
            ' test, so bFPM ends False for it.
            If Not bFPM Then
                If oWindow.CFNotSet_IsComponentPartsStops Then
                    oWindow.CF_IsComponentPartsStops = CustomCondition("IsComponentPartsStops", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsStops = False
                End If
                bFPM = oWindow.CF_IsComponentPartsStops
                If bFPM Then
                    If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                        oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                        oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                    End If
                    bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
                End If
                If bFPM Then
                    If oWindow.CFNotSet_IsVinyl Then
                        oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                        oWindow.CFNotSet_IsVinyl = False
                    End If
                    bFPM = Not oWindow.CF_IsVinyl
                End If
            End If
            ' bFPM is True here when any one of the six groups held, and the non-vinyl component
            ' price is written under "Component Part Price" for unit i. Several later rules write
            ' the same key, so when more than one rule matches a unit, the last matching rule in
            ' this order makes the final write.
            If bFPM Then
                _value = CustomValue("ReturnComponentPartsNonVinylPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Part Price", _value)
                ' Unit rules pass i as the unit index and a rule-specific id; the ids run from
                ' 85044 here to 85058 at the backbevel rule, one per rule in order, so each
                ' history entry shows which block wrote it.
                AddPricingHistory("Component Part Price", _value, i, , , , , 85044, _originalValue, blnNoFormat:=False)
            End If
            ' Sash rule: not vinyl AND sash components AND sub-unit included. IsVinyl is evaluated
            ' here even when the chain above never needed it. These tests equal the chain's sash
            ' group, so a unit that matched that group is written again with the sash-components
            ' price.
            If oWindow.CFNotSet_IsVinyl Then
                oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                oWindow.CFNotSet_IsVinyl = False
            End If
            bFPM = Not oWindow.CF_IsVinyl
            If bFPM Then
                If oWindow.CFNotSet_IsComponentPartsSashComponents Then
                    oWindow.CF_IsComponentPartsSashComponents = CustomCondition("IsComponentPartsSashComponents", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsSashComponents = False
                End If
                bFPM = oWindow.CF_IsComponentPartsSashComponents
            End If
            If bFPM Then
                If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
            End If
            If bFPM Then
                _value = CustomValue("ReturnComponentPartsSashComponentsPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Part Price", _value)
                AddPricingHistory("Component Part Price", _value, i, , , , , 85045, _originalValue, blnNoFormat:=False)
            End If
            ' Weatherstrip rule: weatherstrip component AND not lineal weatherstrip AND sub-unit
            ' included; there is no vinyl test.
            If oWindow.CFNotSet_IsComponentPartsWeatherstrip Then
                oWindow.CF_IsComponentPartsWeatherstrip = CustomCondition("IsComponentPartsWeatherstrip", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                oWindow.CFNotSet_IsComponentPartsWeatherstrip = False
            End If
            bFPM = oWindow.CF_IsComponentPartsWeatherstrip
            If bFPM Then
                If oWindow.CFNotSet_IsLinealWeatherstrip Then
                    oWindow.CF_IsLinealWeatherstrip = CustomCondition("IsLinealWeatherstrip", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsLinealWeatherstrip = False
                End If
                ' Negated: a lineal weatherstrip unit fails here even when it is a weatherstrip
                ' component, and sub-unit included is then not evaluated for this rule.
                bFPM = Not oWindow.CF_IsLinealWeatherstrip
            End If
            If bFPM Then
                If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
            End If
            If bFPM Then
                _value = CustomValue("ReturnComponentPartsWeatherstripPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Part Price", _value)
                AddPricingHistory("Component Part Price", _value, i, , , , , 85046, _originalValue, blnNoFormat:=False)
            End If
            ' Vinyl glazing bead rule: vinyl AND glazing bead AND not lineal glazing bead AND
            ' sub-unit included. It and the next rule differ only in the vinyl test, so for one
            ' unit at most one of the two glazing-bead prices is written.
            If oWindow.CFNotSet_IsVinyl Then
                oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                oWindow.CFNotSet_IsVinyl = False
            End If
            bFPM = oWindow.CF_IsVinyl
            If bFPM Then
                If oWindow.CFNotSet_IsComponentPartsGlazingBead Then
                    oWindow.CF_IsComponentPartsGlazingBead = CustomCondition("IsComponentPartsGlazingBead", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsGlazingBead = False
                End If
                bFPM = oWindow.CF_IsComponentPartsGlazingBead
            End If
            If bFPM Then
                If oWindow.CFNotSet_IsLinealGlazingBead Then
                    oWindow.CF_IsLinealGlazingBead = CustomCondition("IsLinealGlazingBead", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsLinealGlazingBead = False
                End If
                bFPM = Not oWindow.CF_IsLinealGlazingBead
            End If
            If bFPM Then
                If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
            End If
            If bFPM Then
                _value = CustomValue("ReturnComponentPartsGlazingBeadPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Part Price", _value)
                AddPricingHistory("Component Part Price", _value, i, , , , , 85047, _originalValue, blnNoFormat:=False)
            End If
            ' Non-vinyl glazing bead rule: the same tests as above with IsVinyl negated, priced by
            ' the non-vinyl glazing bead value.
            If oWindow.CFNotSet_IsVinyl Then
                oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                oWindow.CFNotSet_IsVinyl = False
            End If
            bFPM = Not oWindow.CF_IsVinyl
            If bFPM Then
                If oWindow.CFNotSet_IsComponentPartsGlazingBead Then
                    oWindow.CF_IsComponentPartsGlazingBead = CustomCondition("IsComponentPartsGlazingBead", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsComponentPartsGlazingBead = False
                End If
                bFPM = oWindow.CF_IsComponentPartsGlazingBead
            End If
            If bFPM Then
                If oWindow.CFNotSet_IsLinealGlazingBead Then
                    oWindow.CF_IsLinealGlazingBead = CustomCondition("IsLinealGlazingBead", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsLinealGlazingBead = False
                End If
                bFPM = Not oWindow.CF_IsLinealGlazingBead
            End If
            If bFPM Then
                If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
            End If
            If bFPM Then
                _value = CustomValue("ReturnComponentPartsGlazingBeadNonVinylPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Part Price", _value)
                AddPricingHistory("Component Part Price", _value, i, , , , , 85048, _originalValue, blnNoFormat:=False)
            End If
            ' Extension jamb rule: extension jambs AND not lineal bulk parts AND sub-unit included
            ' AND not vinyl, priced by the XJMB value.
            If oWindow.CFNotSet_IsComponentPartsExtensionJambs Then
                oWindow.CF_IsComponentPartsExtensionJambs = CustomCondition("IsComponentPartsExtensionJambs", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                oWindow.CFNotSet_IsComponentPartsExtensionJambs = False
            End If
            bFPM = oWindow.CF_IsComponentPartsExtensionJambs
            If bFPM Then
                If oWindow.CFNotSet_IsLinealBulkParts Then
                    oWindow.CF_IsLinealBulkParts = CustomCondition("IsLinealBulkParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsLinealBulkParts = False
                End If
                ' The lineal bulk result is negated here while the lineal bulk rule below requires
                ' it True, so one unit can't receive both the XJMB price and the lineal bulk
                ' price.
                bFPM = Not oWindow.CF_IsLinealBulkParts
            End If
            If bFPM Then
                If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
            End If
            If bFPM Then
                If oWindow.CFNotSet_IsVinyl Then
                    oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsVinyl = False
                End If
                bFPM = Not oWindow.CF_IsVinyl
            End If
            If bFPM Then
                _value = CustomValue("ReturnComponentPartsXJMBPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Part Price", _value)
                AddPricingHistory("Component Part Price", _value, i, , , , , 85049, _originalValue, blnNoFormat:=False)
            End If
            ' Other-component rule: other component AND sub-unit included, with no vinyl or lineal
            ' test.
            If oWindow.CFNotSet_IsComponentPartsOtherComponent Then
                oWindow.CF_IsComponentPartsOtherComponent = CustomCondition("IsComponentPartsOtherComponent", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                oWindow.CFNotSet_IsComponentPartsOtherComponent = False
            End If
            bFPM = oWindow.CF_IsComponentPartsOtherComponent
            If bFPM Then
                If oWindow.CFNotSet_IsSubUnitIncludedComponentParts Then
                    oWindow.CF_IsSubUnitIncludedComponentParts = CustomCondition("IsSubUnitIncludedComponentParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsSubUnitIncludedComponentParts = False
                End If
                bFPM = oWindow.CF_IsSubUnitIncludedComponentParts
            End If
            If bFPM Then
                _value = CustomValue("ReturnOtherComponentAddonPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Part Price", _value)
                AddPricingHistory("Component Part Price", _value, i, , , , , 85050, _originalValue, blnNoFormat:=False)
            End If
            ' Lineal bulk rule: not turned off AND lineal bulk parts. TurnedOff is evaluated here
            ' for every unit, so the next rule always finds it cached.
            If oWindow.CFNotSet_TurnedOff Then
                oWindow.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                oWindow.CFNotSet_TurnedOff = False
            End If
            bFPM = Not oWindow.CF_TurnedOff
            If bFPM Then
                If oWindow.CFNotSet_IsLinealBulkParts Then
                    oWindow.CF_IsLinealBulkParts = CustomCondition("IsLinealBulkParts", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsLinealBulkParts = False
                End If
                bFPM = oWindow.CF_IsLinealBulkParts
            End If
            If bFPM Then
                _value = CustomValue("ReturnComponentPartsLinealBulkPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Part Price", _value)
                AddPricingHistory("Component Part Price", _value, i, , , , , 85051, _originalValue, blnNoFormat:=False)
            End If
            ' Stand-alone wood part rule: stand-alone wood part AND not turned off. This rule
            ' always evaluates the stand-alone condition, so the custom-profile rule below reads
            ' it from the cache.
            If oWindow.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                oWindow.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                oWindow.CFNotSet_IsStandAloneComponentPartsWoodPart = False
            End If
            bFPM = oWindow.CF_IsStandAloneComponentPartsWoodPart
            If bFPM Then
                If oWindow.CFNotSet_TurnedOff Then
                    oWindow.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_TurnedOff = False
                End If
                bFPM = Not oWindow.CF_TurnedOff
            End If
            If bFPM Then
                _value = CustomValue("ReturnComponentPartsWoodPartPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Part Price", _value)
                AddPricingHistory("Component Part Price", _value, i, , , , , 85052, _originalValue, blnNoFormat:=False)
            End If
            ' Custom profile rule: the profile answer must be exactly "Not Listed / Custom" with
            ' its question visible, and AndAlso skips IsVisible when the answer differs. The
            ' result goes under its own "Custom WoodPart Profile" key instead of "Component Part
            ' Price".
            bFPM = (oWindow.QV47_ComponentParts_ComponentProfileAnswer = "Not Listed / Custom" AndAlso IsVisible(oWindow.Q47_ComponentParts_ComponentProfile))
            If bFPM Then
                If oWindow.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                    oWindow.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsStandAloneComponentPartsWoodPart = False
                End If
                bFPM = oWindow.CF_IsStandAloneComponentPartsWoodPart
            End If
            If bFPM Then
                _value = CustomValue("ReturnComponentPartCustomProfilePrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Custom WoodPart Profile", _value)
                AddPricingHistory("Custom WoodPart Profile", _value, i, , , , , 85053, _originalValue, blnNoFormat:=False)
            End If
        Next
        ' The order-level section reads only the first entries of lWinInfos, lGaInfos and
        ' lWsInfos, so each must hold at least one element or indexing throws
        ' IndexOutOfRangeException. Its conditions are cached on wrapProps and evaluated against
        ' m_CommonPriceMods, and its history entries pass no unit index.
        oWindow = lWinInfos(0)
        oGrille = lGaInfos(0)
        wni = lWsInfos(0)
        ' Extension Jamb Loose base price applies only when the first window's part category
        ' answer is "Extension Jambs" with its question visible and the order-level stand-alone
        ' wood part condition holds.
        bFPM = (oWindow.QV48_ComponentParts_PartCategoryAnswer = "Extension Jambs" AndAlso IsVisible(oWindow.Q48_ComponentParts_PartCategory))
        If bFPM Then
            If wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                wrapProps.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart = False
            End If
            bFPM = wrapProps.CF_IsStandAloneComponentPartsWoodPart
        End If
        ' The amount comes from the pricing attribute table named in sAttr2, keyed by the category
        ' answer in sAttr with an empty second attribute, for this price book, and is then scaled
        ' to a quarter. Example: a lookup of 48 stores 12 under "Extension Jamb Loose", and
        ' history logs 12 as both value and original.
        If bFPM Then
            sAttr = oWindow.QV48_ComponentParts_PartCategoryAnswer
            sAttr1 = String.Empty
            sAttr2 = "XJMB Component Parts Loose 2017"
            _value = DataAccess.LookupPricingAttr(sAttr2, "0", sAttr, sAttr1, m_iPriceBookID)
            _value = (_value * 0.25)
            _originalValue = _value
            m_CommonPriceMods.SetPriceModValue("Extension Jamb Loose", _value)
            AddPricingHistory("Extension Jamb Loose", _value, , , , , , 85054, _originalValue, blnNoFormat:=False)
        End If
        ' QTY
        bFPM = (oWindow.QV48_ComponentParts_PartCategoryAnswer = "Extension Jambs" AndAlso IsVisible(oWindow.Q48_ComponentParts_PartCategory))
        ' Quantity multiplier: the same category test plus a visible quantity greater than 1. Its
        ' category test and cached stand-alone condition match the base-price rule, so whenever
        ' this block runs, "Extension Jamb Loose" was already set earlier in this call. With a
        ' quantity of 1 or less the base price is left as stored.
        bFPM = (bFPM AndAlso oWindow.QV49_ComponentParts_QuantityFloatValue > 1 AndAlso IsVisible(oWindow.Q49_ComponentParts_QuantityFreeNumeric))
        If bFPM Then
            If wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                wrapProps.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart = False
            End If
            bFPM = wrapProps.CF_IsStandAloneComponentPartsWoodPart
        End If
        If bFPM Then
            ' _originalValue keeps the returned quantity, and the stored amount becomes quantity
            ' times the base price. Example: quantity 3 with a base of 12 stores 36, logged as
            ' value 36 and original 3 with pre-category "x".
            _value = CustomValue("ReturnStandAloneComponentPartsQuantity", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            _originalValue = _value
            _value = (_value * m_CommonPriceMods.GetPriceModValue("Extension Jamb Loose"))
            m_CommonPriceMods.SetPriceModValue("Extension Jamb Loose", _value)
            AddPricingHistory("Extension Jamb Loose", _value, , , , , , 85055, _originalValue, blnNoFormat:=False, strPreCat:="x")
        End If
        ' Kerf jamb rule: the same category and stand-alone tests as the base price, with the
        ' stand-alone result read from the wrapProps cache; the price goes under the separate
        ' "Kerf Jamb" key.
        bFPM = (oWindow.QV48_ComponentParts_PartCategoryAnswer = "Extension Jambs" AndAlso IsVisible(oWindow.Q48_ComponentParts_PartCategory))
        If bFPM Then
            If wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                wrapProps.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandAloneComponentPartsWoodPart = False
            End If
            bFPM = wrapProps.CF_IsStandAloneComponentPartsWoodPart
        End If
        If bFPM Then
            _value = CustomValue("ReturnComponentPartsKerfJambPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            _originalValue = _value
            m_CommonPriceMods.SetPriceModValue("Kerf Jamb", _value)
            AddPricingHistory("Kerf Jamb", _value, , , , , , 85056, _originalValue, blnNoFormat:=False)
        End If
        ' Second per-unit pass, run after the order-level values, with the same parallel-array
        ' indexing and window-set lookup as the first loop; its rules test question answers and
        ' the cached stand-alone wood part condition.
        For i As Integer = 0 To iWindowCount - 1
            oUPriceMods = m_lUnitPriceMods(i)
            oWindow = lWinInfos(i)
            oGrille = lGaInfos(i)
            For w As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(w).windowSet.Windows.Contains(oWindow.oWindow) Then
                    wni = lWsInfos(w)
                    Exit For
                End If
            Next
            ' Component Parts
            bFPM = (oWindow.QV48_ComponentParts_PartCategoryAnswer = "Exterior Casing" AndAlso IsVisible(oWindow.Q48_ComponentParts_PartCategory))
            ' Backband rule: part category "Exterior Casing" and backband applied "Yes", each with
            ' its question visible, then the stand-alone wood part condition; the price goes to
            ' "Component Backband" for unit i.
            bFPM = (bFPM AndAlso oWindow.QV50_ComponentParts_BackbandAppliedAnswer = "Yes" AndAlso IsVisible(oWindow.Q50_ComponentParts_BackbandApplied))
            If bFPM Then
                If oWindow.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                    oWindow.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsStandAloneComponentPartsWoodPart = False
                End If
                bFPM = oWindow.CF_IsStandAloneComponentPartsWoodPart
            End If
            If bFPM Then
                _value = CustomValue("ReturnComponentPartsBackbandAppliedPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Backband", _value)
                AddPricingHistory("Component Backband", _value, i, , , , , 85057, _originalValue, blnNoFormat:=False)
            End If
            ' Component Parts
            bFPM = (oWindow.QV48_ComponentParts_PartCategoryAnswer = "Exterior Casing" AndAlso IsVisible(oWindow.Q48_ComponentParts_PartCategory))
            ' Backbevel rule: exterior casing, a profile answer other than "BKBVL BM (2803)", and
            ' backbevel casing "Yes", each with its question visible. Because the profile test is
            ' a not-equal, an empty profile answer passes it as long as the profile question is
            ' visible.
            bFPM = (bFPM AndAlso oWindow.QV47_ComponentParts_ComponentProfileAnswer <> "BKBVL BM (2803)" AndAlso IsVisible(oWindow.Q47_ComponentParts_ComponentProfile))
            bFPM = (bFPM AndAlso oWindow.QV51_ComponentParts_BackbevelCasingAnswer = "Yes" AndAlso IsVisible(oWindow.Q51_ComponentParts_BackbevelCasing))
            If bFPM Then
                If oWindow.CFNotSet_IsStandAloneComponentPartsWoodPart Then
                    oWindow.CF_IsStandAloneComponentPartsWoodPart = CustomCondition("IsStandAloneComponentPartsWoodPart", New CustomPricingConditionParam(oUPriceMods, m_iPriceBookID))
                    oWindow.CFNotSet_IsStandAloneComponentPartsWoodPart = False
                End If
                bFPM = oWindow.CF_IsStandAloneComponentPartsWoodPart
            End If
            ' The backbevel price goes under "Component Backbevel", a different key from the
            ' backband rule, so a unit meeting both rules gets one write under each key.
            If bFPM Then
                _value = CustomValue("ReturnComponentPartsWoodpartBackbevelPrice", New CustomPricingValueParam(oUPriceMods, m_iPriceBookID))
                _originalValue = _value
                oUPriceMods.SetPriceModValue("Component Backbevel", _value)
                AddPricingHistory("Component Backbevel", _value, i, , , , , 85058, _originalValue, blnNoFormat:=False)
            End If
        Next
        Exit Sub
    End Sub
#End Region
End Class
