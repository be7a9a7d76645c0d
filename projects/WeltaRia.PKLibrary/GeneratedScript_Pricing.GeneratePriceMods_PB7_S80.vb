' Applies a fixed sequence of sill pricing rules to each window index below iWindowCount. For each
' window it takes the price modifier container at the same index in m_lUnitPriceMods and the
' window info at the same index in lWinInfos. Each rule tests answers and visibility on the window
' and wrap, then custom conditions, and either adds a price-book amount to the "Sill" modifier or
' overwrites it. Custom conditions are computed lazily and cached on the window info through
' paired CFNotSet_/CF_ fields, so all rules here share one CustomCondition call per condition per
' window. The rules run in order and the set rules replace what earlier adds left, so their order
' decides the final value.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed together by the same window index, so
    ''' each must hold at least iWindowCount entries. lWsInfos must hold at least iWindowsetCount
    ''' entries. The only state this method changes is the CF_/CFNotSet_ cache fields on each window
    ''' info, each window's "Sill" price modifier, and the pricing history.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S80(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' Holds the running "Sill" amount that is written back. It is Single, so sums are carried
        ' at single precision.
        Dim dControlValue As Single
        ' Holds the raw amount from the price-book lookup, kept apart from dControlValue so that
        ' the history can record both the amount and the resulting total.
        Dim dPrice As Single
        Dim oControlGrilleAppInfo As GrilleAppInfo_PB7
        Dim sCategory As String
        Dim sGroup As String
        Dim sLookup As String
        ' This one flag carries each rule's verdict. Each alternative of a rule is tried only
        ' while the flag is False, and the apply step after it reads whatever the last evaluated
        ' alternative left.
        Dim bPerformAction As Boolean
        Dim oPriceMods As PriceModContainer
        Dim oWindowInfo As WindowInfo_PB7
        ' It is initialised once, outside the window loop. When no window set contains the current
        ' window, it keeps the set found for an earlier window.
        Dim oWindowSetInfo As WindowSetInfo_PB7 = Nothing

        ' When iWindowCount is zero or negative, the loop body never runs and no modifier or
        ' history entry is touched.
        For i = 0 To iWindowCount - 1
            ' The container for window i receives every "Sill" change this method makes for that
            ' window. Its existing "Sill" value is the starting point for the add rules.
            oPriceMods = m_lUnitPriceMods(i)
            oWindowInfo = lWinInfos(i)
            oControlGrilleAppInfo = lGaInfos(i)
            ' Scans the window sets in index order for one whose Windows collection contains this
            ' window's underlying window object.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWindowSetInfo = lWsInfos(j)
                    ' The first matching set wins; later sets that also contain the window are not
                    ' examined.
                    Exit For
                End If
            Next j
            '~~> PRICING_RULE (0) Name: Mull Generic Operation Sill Outswing 1Wide AnySill
            'Pricing Action: Add $(XD Handicap Sill Outswing 1Wide 2017) to "Operation Sill".
            '(Ignore PRU for Add value). 
            bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
            ' Rule 0, first alternative: the unit is Outswing with its operation question visible,
            ' and the wrap's door-sill answer is the thermal-break ADA option with that question
            ' visible. Custom conditions are evaluated only when both of these pass.
            bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            If bPerformAction Then

                ' Lazy cache: CustomCondition runs only while the CFNotSet_ flag is still True,
                ' and the flag is then cleared. Every later rule for this window reuses the stored
                ' CF_ value and does not call CustomCondition again. Clearing the flag before
                ' storing the result would leave a stale default in CF_.
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bPerformAction = oWindowInfo.CF_IsExteriorDoor
                If bPerformAction Then
                    ' Each custom condition is computed only when all previous checks in this
                    ' alternative held. A window that fails IsExteriorDoor therefore never
                    ' triggers the IsOneWide evaluation here.
                    If oWindowInfo.CFNotSet_IsOneWide Then
                        oWindowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOneWide = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsOneWide
                End If
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                End If
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    ' This is negated, so a Teutonic entrance door is excluded from this add. Rule
                    ' 2 below requires the opposite value of the same cached flag.
                    bPerformAction = Not oWindowInfo.CF_IsTeutonicEntranceDoor
                End If
            End If
            ' The rule's alternatives are combined as OR. This one runs only when the previous
            ' alternative left the flag False, and once an alternative passes, the later ones are
            ' skipped.
            If Not bPerformAction Then

                bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                ' Second alternative: identical to the first except for the non-thermal-break ADA
                ' sill answer. Together the two accept either ADA sill answer for an exterior,
                ' one-wide, included-frame, non-Teutonic door.
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then

                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsOneWide Then
                            oWindowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsOneWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsOneWide
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                            oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                        End If
                        bPerformAction = Not oWindowInfo.CF_IsTeutonicEntranceDoor
                    End If
                End If
            End If

            If Not bPerformAction Then

                bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                ' Third alternative: the thermal-break sill again, but IsThreeWide replaces
                ' IsOneWide. A three-wide exterior door therefore also receives the 1Wide lookup
                ' amount.
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then

                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsThreeWide Then
                            ' IsThreeWide is cached on the window info in the same way. When it
                            ' was already computed by earlier code, no new CustomCondition call is
                            ' made.
                            oWindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsThreeWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsThreeWide
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                            oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                        End If
                        ' Negated as in the first alternative: Teutonic entrance doors are
                        ' excluded from the three-wide path as well.
                        bPerformAction = Not oWindowInfo.CF_IsTeutonicEntranceDoor
                    End If
                End If
            End If
            If Not bPerformAction Then

                bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                ' Fourth alternative: the three-wide check with the non-thermal-break ADA sill
                ' answer. If this also fails, bPerformAction stays False and rule 0 adds nothing
                ' for this window.
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then

                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsThreeWide Then
                            oWindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsThreeWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsThreeWide
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                            oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                        End If
                        bPerformAction = Not oWindowInfo.CF_IsTeutonicEntranceDoor
                    End If
                End If
            End If
            ' Runs once per window when any of the four alternatives of rule 0 passed. It adds the
            ' amount instead of replacing it, so earlier contributions to "Sill" are kept.
            If bPerformAction Then
                'Compute Value
                sCategory = oWindowInfo.QV24_Unit_OperationAnswer
                sGroup = String.Empty
                sLookup = "XD Handicap Sill Outswing 1Wide 2017"
                ' Every passing alternative required the operation answer "Outswing", so the
                ' category passed to the lookup is always "Outswing" here. The group is empty and
                ' the second argument is the literal "0".
                dPrice = DataAccess.LookupPricingAttr(sLookup, "0", sCategory, sGroup, m_iPriceBookID)
                ' The additive step: if "Sill" already held 40 and the lookup returned 25, the new
                ' value is 65.
                dControlValue = dPrice
                'Apply back
                dControlValue += oPriceMods.GetPriceModValue("Sill")
                ' The summed value replaces the container's "Sill" entry. Rules later in this
                ' method read this updated total.
                oPriceMods.SetPriceModValue("Sill", dControlValue)
                ' Logs the new total together with the looked-up amount, with the operator "+",
                ' the window index i, and the numeric tag 85197. Each rule in this method passes a
                ' different tag.
                AddPricingHistory("Sill", dControlValue, i, -1, SubUnitTypes.NONE, -1, "+", 85197, dPrice, False)
            End If
            '~~> PRICING_RULE (1) Name: Mull Generic Operation Sill Outswing 1Wide ADA
            'Pricing Action: Add $(XD Handicap Sill Outswing 1Wide 2017) to "Operation Sill".
            '(Ignore PRU for Add value). 
            bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
            ' Rule 1 checks the same question answers as rule 0, but each alternative starts with
            ' IsComponentPartsSillOnly. A window that passes both rules receives the same lookup
            ' amount twice.
            bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            If bPerformAction Then
                ' The first evaluation of IsComponentPartsSillOnly for a window happens here, and
                ' only when the Outswing and thermal-break sill checks passed. Its cached result
                ' is reused by rule 3.
                If oWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
                    oWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                bPerformAction = oWindowInfo.CF_IsComponentPartsSillOnly
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsExteriorDoor
                End If
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsOneWide Then
                        oWindowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOneWide = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsOneWide
                End If
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    ' As in rule 0, Teutonic entrance doors are excluded from this additive rule.
                    bPerformAction = Not oWindowInfo.CF_IsTeutonicEntranceDoor
                End If
            End If
            If Not bPerformAction Then

                bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                ' Second alternative: the non-thermal-break ADA sill answer, with the same
                ' component-parts, exterior, one-wide and non-Teutonic checks.
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsComponentPartsSillOnly
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsExteriorDoor Then
                            oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsOneWide Then
                            oWindowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsOneWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsOneWide
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                            oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                        End If
                        bPerformAction = Not oWindowInfo.CF_IsTeutonicEntranceDoor
                    End If
                End If
            End If
            If Not bPerformAction Then

                bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                ' Third alternative: the three-wide variant. Here the Teutonic check comes before
                ' IsThreeWide. Because every step is ANDed, the outcome is unchanged, but
                ' IsThreeWide is not computed for a Teutonic door on this path.
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsComponentPartsSillOnly
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsExteriorDoor Then
                            oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                            oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                        End If
                        bPerformAction = Not oWindowInfo.CF_IsTeutonicEntranceDoor
                    End If
                    ' IsThreeWide is evaluated last in this alternative, so it is computed only
                    ' for non-Teutonic exterior component-parts-only doors.
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsThreeWide Then
                            oWindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsThreeWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsThreeWide
                    End If
                End If
            End If
            If Not bPerformAction Then

                bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                ' Fourth alternative: the three-wide path with the non-thermal-break ADA sill.
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
                        oWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsComponentPartsSillOnly
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsExteriorDoor Then
                            oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                            oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                        End If
                        bPerformAction = Not oWindowInfo.CF_IsTeutonicEntranceDoor
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsThreeWide Then
                            oWindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsThreeWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsThreeWide
                    End If
                End If
            End If
            ' Rule 1's apply step uses the same lookup, category and additive pattern as rule 0.
            ' If rule 0 already raised "Sill" from 40 to 65 with an amount of 25, this step raises
            ' it to 90.
            If bPerformAction Then
                'Compute Value
                sCategory = oWindowInfo.QV24_Unit_OperationAnswer
                sGroup = String.Empty
                sLookup = "XD Handicap Sill Outswing 1Wide 2017"
                ' The category is again the operation answer, which every passing alternative has
                ' fixed to "Outswing".
                dPrice = DataAccess.LookupPricingAttr(sLookup, "0", sCategory, sGroup, m_iPriceBookID)
                dControlValue = dPrice
                'Apply back
                dControlValue += oPriceMods.GetPriceModValue("Sill")
                oPriceMods.SetPriceModValue("Sill", dControlValue)
                ' Logged with the tag 85198, so rule 0 and rule 1 contributions can be told apart
                ' in the history.
                AddPricingHistory("Sill", dControlValue, i, -1, SubUnitTypes.NONE, -1, "+", 85198, dPrice, False)
            End If
            '~~> PRICING_RULE (2) Name: Mull Generic Operation Sill Outswing 1Wide Teutonic AnySill
            'Pricing Action: Set the initial value of "Operation Sill" to be from $(XD Handicap Sill Outswing 1Wide Teutonic 2014). 
            bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
            ' Rule 2 has only this single alternative. Only the thermal-break ADA sill answer
            ' qualifies, and there is no fallback for the non-thermal-break answer as in rules 0
            ' and 1.
            bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            If bPerformAction Then
                ' Unlike rules 0 and 1, this rule does not test IsExteriorDoor.
                If oWindowInfo.CFNotSet_IsOneWide Then
                    oWindowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsOneWide = False
                End If
                bPerformAction = oWindowInfo.CF_IsOneWide
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                End If
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    ' Not negated: this rule requires a Teutonic entrance door. It reads the same
                    ' cached flag that rules 0 and 1 negated, so for a given window it cannot fire
                    ' together with the additive steps of those two rules.
                    bPerformAction = oWindowInfo.CF_IsTeutonicEntranceDoor
                End If
            End If
            ' When the rule passes, the "Sill" value is overwritten instead of added to. Any
            ' amount placed there before this point, including amounts from outside this method,
            ' is replaced.
            If bPerformAction Then
                'Compute Value
                sCategory = wrapProps.QV99_CasingJambsTrim_DoorSillAnswer
                sGroup = String.Empty
                sLookup = "XD Handicap Sill Outswing 1Wide Teutonic 2014"
                ' The category comes from the wrap's door-sill answer, not the operation answer.
                ' It always equals "ADA-compliant w/ Thermal Break" here, because the rule
                ' required that answer.
                dPrice = DataAccess.LookupPricingAttr(sLookup, "0", sCategory, sGroup, m_iPriceBookID)
                ' No GetPriceModValue is added. The looked-up amount becomes the whole "Sill"
                ' value: if "Sill" held 40 and the lookup returns 30, it becomes 30.
                dControlValue = dPrice
                'Apply back
                oPriceMods.SetPriceModValue("Sill", dControlValue)
                ' Logged with the operator "=" and the tag 85199 to mark a replacement rather than
                ' an addition.
                AddPricingHistory("Sill", dControlValue, i, -1, SubUnitTypes.NONE, -1, "=", 85199, dPrice, False)
            End If
            '~~> PRICING_RULE (3) Name: Mull Generic Operation Sill Outswing 1Wide ADA Teutonic
            'Pricing Action: Set the initial value of "Operation Sill" to be from $(XD Handicap Sill Outswing 1Wide Teutonic 2014). 
            bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
            ' Rule 3 has a single alternative as well: thermal-break ADA sill,
            ' component-parts-only, one-wide and Teutonic, with no exterior-door or included-frame
            ' check.
            bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            If bPerformAction Then
                If oWindowInfo.CFNotSet_IsComponentPartsSillOnly Then
                    oWindowInfo.CF_IsComponentPartsSillOnly = CustomCondition("IsComponentPartsSillOnly", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsComponentPartsSillOnly = False
                End If
                ' This reuses the IsComponentPartsSillOnly result cached by rule 1 when that rule
                ' reached this condition.
                bPerformAction = oWindowInfo.CF_IsComponentPartsSillOnly
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsOneWide Then
                        oWindowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsOneWide = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsOneWide
                End If
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        oWindowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    ' A Teutonic entrance door is required. A window that passes both rule 2 and
                    ' rule 3 is set twice with the same lookup name and category, so the final
                    ' value matches, but two history entries are written.
                    bPerformAction = oWindowInfo.CF_IsTeutonicEntranceDoor
                End If
            End If
            ' An overwrite like rule 2's: the lookup amount replaces whatever "Sill" holds at this
            ' point.
            If bPerformAction Then
                'Compute Value
                sCategory = wrapProps.QV99_CasingJambsTrim_DoorSillAnswer
                sGroup = String.Empty
                sLookup = "XD Handicap Sill Outswing 1Wide Teutonic 2014"
                dPrice = DataAccess.LookupPricingAttr(sLookup, "0", sCategory, sGroup, m_iPriceBookID)
                dControlValue = dPrice
                'Apply back
                oPriceMods.SetPriceModValue("Sill", dControlValue)
                ' Logged with the operator "=" and the tag 85200.
                AddPricingHistory("Sill", dControlValue, i, -1, SubUnitTypes.NONE, -1, "=", 85200, dPrice, False)
            End If
            '~~> PRICING_RULE (4) Name: Mull Generic Operation Sill Outswing French Narrow Frame Adjacent Panel to French
            'Pricing Action: Add $(XD Handicap Sill Outswing 2Wide 2017) to "Operation Sill".
            '(Ignore PRU for Add value). 
            bPerformAction = oWindowInfo.DV19_FrameWidthValue <= 75.375 AndAlso Me.IsVisible(oWindowInfo.D19_FrameWidthFree)
            ' Rule 4 opens with a frame-width bound. The width must be at most 75.375 and its
            ' field must be visible: 75.375 passes and 75.5 fails. The Outswing and thermal-break
            ' sill checks follow.
            bPerformAction = bPerformAction AndAlso oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
            bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
            If bPerformAction Then
                If oWindowInfo.CFNotSet_IsExteriorDoor Then
                    oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bPerformAction = oWindowInfo.CF_IsExteriorDoor
                If bPerformAction Then
                    ' The first alternative requires a French-hinged exterior door. This is the
                    ' first place in the method where IsFrenchHinged is evaluated and cached.
                    If oWindowInfo.CFNotSet_IsFrenchHinged Then
                        oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsFrenchHinged
                End If
                If bPerformAction Then
                    ' IsTwoWide is used only by rule 4. Its first evaluation for a window happens
                    ' here or in a later alternative of this rule.
                    If oWindowInfo.CFNotSet_IsTwoWide Then
                        oWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsTwoWide = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsTwoWide
                End If
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Second alternative: the same width, French-hinged and two-wide checks with the
            ' non-thermal-break ADA sill answer.
            If Not bPerformAction Then

                bPerformAction = oWindowInfo.DV19_FrameWidthValue <= 75.375 AndAlso Me.IsVisible(oWindowInfo.D19_FrameWidthFree)
                bPerformAction = bPerformAction AndAlso oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsFrenchHinged Then
                            oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsFrenchHinged = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsFrenchHinged
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsTwoWide Then
                            oWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsTwoWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsTwoWide
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                    End If
                End If
            End If
            ' Third alternative: there is no width bound here. A three-wide exterior door with an
            ' included frame and either thermal-break sill qualifies, whatever its width.
            If Not bPerformAction Then

                bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                ' Rule 4 has no Teutonic check in any alternative. A Teutonic door whose "Sill"
                ' was set by rule 2 or 3 can still have this amount added on top.
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then

                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsThreeWide Then
                            oWindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsThreeWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsThreeWide
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                    End If
                End If
            End If
            If Not bPerformAction Then

                bPerformAction = oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                ' Fourth alternative: the three-wide path with the non-thermal-break ADA sill.
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then

                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsThreeWide Then
                            oWindowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsThreeWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsThreeWide
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                    End If
                End If
            End If
            ' Fifth alternative: the width bound returns, and IsFrenchHinged is negated below.
            ' Together with the first alternative, any two-wide exterior door of width 75.375 or
            ' less with an included frame qualifies, whether or not it is French-hinged.
            If Not bPerformAction Then

                bPerformAction = oWindowInfo.DV19_FrameWidthValue <= 75.375 AndAlso Me.IsVisible(oWindowInfo.D19_FrameWidthFree)
                bPerformAction = bPerformAction AndAlso oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsFrenchHinged Then
                            oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsFrenchHinged = False
                        End If
                        ' Negated French-hinged check. It reuses the cached value from the first
                        ' alternative when that alternative got this far.
                        bPerformAction = Not oWindowInfo.CF_IsFrenchHinged
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsTwoWide Then
                            oWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsTwoWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsTwoWide
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                    End If
                End If
            End If
            If Not bPerformAction Then

                bPerformAction = oWindowInfo.DV19_FrameWidthValue <= 75.375 AndAlso Me.IsVisible(oWindowInfo.D19_FrameWidthFree)
                bPerformAction = bPerformAction AndAlso oWindowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso Me.IsVisible(oWindowInfo.Q24_Unit_Operation)
                ' Sixth alternative: the non-French-hinged two-wide path with the
                ' non-thermal-break ADA sill. It pairs with the second alternative in the same way
                ' the fifth pairs with the first.
                bPerformAction = bPerformAction AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso Me.IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)
                If bPerformAction Then
                    If oWindowInfo.CFNotSet_IsExteriorDoor Then
                        oWindowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bPerformAction = oWindowInfo.CF_IsExteriorDoor
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsFrenchHinged Then
                            oWindowInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsFrenchHinged = False
                        End If
                        bPerformAction = Not oWindowInfo.CF_IsFrenchHinged
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsTwoWide Then
                            oWindowInfo.CF_IsTwoWide = CustomCondition("IsTwoWide", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsTwoWide = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsTwoWide
                    End If
                    If bPerformAction Then
                        If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                            oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMods, m_iPriceBookID))
                            oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        bPerformAction = oWindowInfo.CF_IsSubUnitIncludedFrame
                    End If
                End If
            End If
            ' Runs when any of the six alternatives passed. It adds to the current "Sill" value,
            ' which may already hold rule 0 or rule 1 additions or a rule 2 or rule 3 replacement.
            If bPerformAction Then
                'Compute Value
                sCategory = oWindowInfo.QV24_Unit_OperationAnswer
                sGroup = String.Empty
                sLookup = "XD Handicap Sill Outswing 2Wide 2017"
                ' Uses the 2Wide lookup name, even for three-wide doors that passed through the
                ' third or fourth alternative. The category is "Outswing", as all six alternatives
                ' require it.
                dPrice = DataAccess.LookupPricingAttr(sLookup, "0", sCategory, sGroup, m_iPriceBookID)
                dControlValue = dPrice
                'Apply back
                dControlValue += oPriceMods.GetPriceModValue("Sill")
                oPriceMods.SetPriceModValue("Sill", dControlValue)
                ' Logged with the operator "+" and the tag 85201. This is the last change this
                ' method makes for window i before the loop moves on to the next window.
                AddPricingHistory("Sill", dControlValue, i, -1, SubUnitTypes.NONE, -1, "+", 85201, dPrice, False)
            End If
        Next i
    End Sub

End Class
