' Walks every unit in a pricing run and sets impact-glass, fire-rating, impact-panel, unit-package
' and sill price modifiers on the unit and sub-unit PriceModContainer objects, logging each change
' through AddPricingHistory. For each unit index, the same position is read from m_lUnitPriceMods,
' lWinInfos and the nested glass and slab arrays, so those collections must line up by index. Each
' modifier is gated by a chain of alternatives. Each alternative compares an answer string against
' a literal, checks IsVisible on its question, then tests custom conditions that are evaluated
' lazily and cached on the info objects through CFNotSet_ flags. Values come from named
' CustomValue routines or a DataAccess lookup; all but the last sill step overwrite the modifier,
' while that one adds to whatever Sill value the door-sill step left.
Imports WeltaRia.PKLibrary.NonCS_Pricing

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs over iWindowCount units. iWindowCount must not exceed the length of m_lUnitPriceMods,
    ''' lWinInfos or lGaInfos, and iWindowsetCount must not exceed lWsInfos, or indexing throws. The
    ''' info objects passed in are mutated: their CF_ results and CFNotSet_ flags are written here,
    ''' so a later call with the same objects reuses conditions already computed instead of calling
    ''' CustomCondition again. When iWindowCount is zero the loop body never runs and nothing is
    ''' changed.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S80(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Single-precision working values. dOrigVal holds the raw result of a lookup or
        ' CustomValue routine and is logged separately from dVal, which is what lands in the
        ' container; the two differ only in the additive sill step at the end.
        Dim dVal, dOrigVal As Single
        Dim satGA As GrilleAppInfo_PB8
        Dim sKey1, sKey2, sKey3 As String
        Dim pmcWrap, pmcUnit, pmcMull As PriceModContainer
        ' Shared gate for every modifier below. Each section restarts it with its own first answer
        ' test. Within the Lami Glass, panel, Door Sill and Sill chains, a False value falls
        ' through to the next alternative and a True value skips the rest.
        Dim bWorked As Boolean
        Dim windowSet As WindowSetInfo_PB8 = Nothing
        For windowCount As Integer = 0 To iWindowCount - 1
            ' The unit's price-mod container. Its lSubUnits lists decide how many glass and panel
            ' sub-units are priced, not the lengths of the info arrays.
            pmcUnit = m_lUnitPriceMods.Item(windowCount)
            Dim windowInfo As WindowInfo_PB8 = lWinInfos(windowCount)
            satGA = lGaInfos(windowCount)
            For windowsetCounter As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(windowsetCounter).windowSet.Windows.Contains(windowInfo.oWindow) Then
                    windowSet = lWsInfos(windowsetCounter)
                    Exit For
                End If
            Next
            'Glass Pricing
            For glassCounter As Integer = 0 To pmcUnit.lSubUnits(SubUnitTypes.Glass).Count - 1
                ' Lami Glass applies when the glass performance answer is one of eight literal
                ' values, its question is visible, and the glass is neither vinyl nor RunNewGlass.
                ' The eight branches differ only in the answer string, so at most one can match on
                ' the compare, and the cached conditions keep repeated branches cheap.
                pmcMull = pmcUnit.lSubUnits(SubUnitTypes.Glass).Item(glassCounter)
                ' Glass info is indexed by unit, then by sub-unit position, so
                ' lGlassInfos(windowCount) needs at least as many entries as the unit's Glass
                ' sub-unit list.
                Dim gInfo As GlassInfo_PB8 = lGlassInfos(windowCount)(glassCounter)


                'Lami Glass
                bWorked = gInfo.QV91_Performance_PerformanceAnswer = "Impact Missile D - Zone 3" AndAlso IsVisible(gInfo.Q91_Performance_Performance)

                ' Cached-condition pattern used throughout. CFNotSet_X being True means the
                ' condition has not yet been evaluated for this info object, so CustomCondition is
                ' called with the container and price book, the result is stored in CF_X and the
                ' flag is cleared. Later branches and later calls then read CF_X directly. Because
                ' this sits inside If bWorked, glass whose answer never matches never has IsVinyl
                ' evaluated.
                If bWorked Then
                    If gInfo.CFNotSet_IsVinyl Then
                        gInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        gInfo.CFNotSet_IsVinyl = False
                    End If
                    ' Vinyl glass fails this branch. Since the cached IsVinyl result is the same
                    ' for every later branch, that glass cannot earn Lami Glass through any of
                    ' them.
                    bWorked = Not gInfo.CF_IsVinyl
                End If
                ' RunNewGlass is evaluated only after IsVinyl passed, so for vinyl glass its flag
                ' stays set and no CustomCondition call is made for it.
                If bWorked Then
                    If gInfo.CFNotSet_RunNewGlass Then
                        gInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        gInfo.CFNotSet_RunNewGlass = False
                    End If
                    bWorked = Not gInfo.CF_RunNewGlass
                End If

                ' Each fallback branch runs only when every earlier one failed, whether on the
                ' answer compare or on a custom condition.
                If Not bWorked Then
                    ' Trace for answer "Impact Missile D - Zone 4", visible, not vinyl, not
                    ' RunNewGlass. The first branch and this one fail on the string compare, so
                    ' AndAlso skips IsVisible. The Zone 4 branch then matches, calls IsVinyl and
                    ' RunNewGlass once each and leaves bWorked True, so every later If Not bWorked
                    ' is skipped.
                    bWorked = gInfo.QV91_Performance_PerformanceAnswer = "Impact Missile D - Zone 3 - Not Rated" AndAlso IsVisible(gInfo.Q91_Performance_Performance)

                    If bWorked Then
                        If gInfo.CFNotSet_IsVinyl Then
                            gInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not gInfo.CF_IsVinyl
                    End If
                    If bWorked Then
                        If gInfo.CFNotSet_RunNewGlass Then
                            gInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_RunNewGlass = False
                        End If
                        bWorked = Not gInfo.CF_RunNewGlass
                    End If
                End If

                If Not bWorked Then
                    bWorked = gInfo.QV91_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(gInfo.Q91_Performance_Performance)

                    If bWorked Then
                        If gInfo.CFNotSet_IsVinyl Then
                            gInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not gInfo.CF_IsVinyl
                    End If
                    If bWorked Then
                        If gInfo.CFNotSet_RunNewGlass Then
                            gInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_RunNewGlass = False
                        End If
                        bWorked = Not gInfo.CF_RunNewGlass
                    End If
                End If

                If Not bWorked Then
                    bWorked = gInfo.QV91_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Dade County" AndAlso IsVisible(gInfo.Q91_Performance_Performance)

                    If bWorked Then
                        If gInfo.CFNotSet_IsVinyl Then
                            gInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not gInfo.CF_IsVinyl
                    End If
                    If bWorked Then
                        If gInfo.CFNotSet_RunNewGlass Then
                            gInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_RunNewGlass = False
                        End If
                        bWorked = Not gInfo.CF_RunNewGlass
                    End If
                End If

                If Not bWorked Then
                    bWorked = gInfo.QV91_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(gInfo.Q91_Performance_Performance)

                    If bWorked Then
                        If gInfo.CFNotSet_IsVinyl Then
                            gInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not gInfo.CF_IsVinyl
                    End If
                    If bWorked Then
                        If gInfo.CFNotSet_RunNewGlass Then
                            gInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_RunNewGlass = False
                        End If
                        bWorked = Not gInfo.CF_RunNewGlass
                    End If
                End If

                If Not bWorked Then
                    bWorked = gInfo.QV91_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(gInfo.Q91_Performance_Performance)

                    If bWorked Then
                        If gInfo.CFNotSet_IsVinyl Then
                            gInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not gInfo.CF_IsVinyl
                    End If
                    If bWorked Then
                        If gInfo.CFNotSet_RunNewGlass Then
                            gInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_RunNewGlass = False
                        End If
                        bWorked = Not gInfo.CF_RunNewGlass
                    End If
                End If

                If Not bWorked Then
                    ' The glass chain accepts "Standard Performance" in addition to the seven
                    ' answers the panel chain accepts below.
                    bWorked = gInfo.QV91_Performance_PerformanceAnswer = "Standard Performance" AndAlso IsVisible(gInfo.Q91_Performance_Performance)

                    If bWorked Then
                        If gInfo.CFNotSet_IsVinyl Then
                            gInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not gInfo.CF_IsVinyl
                    End If
                    If bWorked Then
                        If gInfo.CFNotSet_RunNewGlass Then
                            gInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_RunNewGlass = False
                        End If
                        bWorked = Not gInfo.CF_RunNewGlass
                    End If
                End If

                If Not bWorked Then
                    bWorked = gInfo.QV91_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(gInfo.Q91_Performance_Performance)

                    If bWorked Then
                        If gInfo.CFNotSet_IsVinyl Then
                            gInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not gInfo.CF_IsVinyl
                    End If
                    If bWorked Then
                        If gInfo.CFNotSet_RunNewGlass Then
                            gInfo.CF_RunNewGlass = CustomCondition("RunNewGlass", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            gInfo.CFNotSet_RunNewGlass = False
                        End If
                        bWorked = Not gInfo.CF_RunNewGlass
                    End If
                End If

                ' Overwrites rather than adds: the container's Lami Glass value becomes exactly
                ' what ReturnImpactGlassPrice returns for this sub-unit. When no branch matched,
                ' the existing value is left untouched, not reset to zero.
                If bWorked Then
                    dOrigVal = CustomValue("ReturnImpactGlassPrice", New CustomPricingValueParam(pmcMull, m_iPriceBookID))
                    dVal = dOrigVal
                    pmcMull.SetPriceModValue("Lami Glass", dVal)
                    ' History entry for a sub-unit change. The unit index, sub-unit index and
                    ' SubUnitTypes.Glass identify the row, "=" marks an assignment, and dOrigVal
                    ' equals dVal because no arithmetic was applied.
                    Me.AddPricingHistory("Lami Glass", dVal, windowCount, glassCounter, SubUnitTypes.Glass, -1, "=", 86921, dOrigVal, False)
                End If
            Next

            'Fire Rated
            bWorked = windowInfo.QV93_Unit_FireRatingAnswer = "20 Minute" AndAlso IsVisible(windowInfo.Q93_Unit_FireRating)


            ' Fire Rated has no custom-condition gate. It needs only the "20 Minute" answer on a
            ' visible question and is priced once per unit against the unit container rather than
            ' a sub-unit.
            If bWorked Then
                dOrigVal = CustomValue("GetFireRatingPrice", New CustomPricingValueParam(pmcUnit, m_iPriceBookID))
                dVal = dOrigVal
                pmcUnit.SetPriceModValue("Fire Rated", dVal)
                ' Unit-level entries pass -1 for the sub-unit index and cast -1 to SubUnitTypes,
                ' because no sub-unit is involved; the Unit Package and Sill entries below follow
                ' the same convention.
                Me.AddPricingHistory("Fire Rated", dVal, windowCount, -1, CType(-1, SubUnitTypes), -1, "=", 86922, dOrigVal, False)
            End If

            ' Raised-panel pricing walks the Panel sub-units but reads their info from lSlabInfos,
            ' so that jagged array must match the Panel list by position, just as lGlassInfos
            ' matches the Glass list.
            For slabCount As Integer = 0 To pmcUnit.lSubUnits(SubUnitTypes.Panel).Count - 1
                pmcMull = pmcUnit.lSubUnits(SubUnitTypes.Panel).Item(slabCount)
                Dim sInfo As SlabInfo_PB8 = lSlabInfos(windowCount)(slabCount)

                'Raised Panel...Impact
                bWorked = sInfo.QV95_Performance_PerformanceAnswer = "Impact Missile D - Zone 3" AndAlso IsVisible(sInfo.Q95_Performance_Performance)

                ' Panels test IsComponentParts before IsVinyl, so a component-parts panel never
                ' has IsVinyl evaluated here. Both results are cached on the slab info, separately
                ' from the glass caches even though one condition name is shared.
                If bWorked Then
                    If sInfo.CFNotSet_IsComponentParts Then
                        sInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        sInfo.CFNotSet_IsComponentParts = False
                    End If
                    bWorked = Not sInfo.CF_IsComponentParts
                End If
                If bWorked Then
                    If sInfo.CFNotSet_IsVinyl Then
                        sInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                        sInfo.CFNotSet_IsVinyl = False
                    End If
                    bWorked = Not sInfo.CF_IsVinyl
                End If

                ' Panels accept seven answers: the glass list minus "Standard Performance". A
                ' panel answered "Standard Performance" falls through every branch and receives no
                ' Impact Raised Panel value.
                If Not bWorked Then
                    bWorked = sInfo.QV95_Performance_PerformanceAnswer = "Impact Missile D - Zone 3 - Not Rated" AndAlso IsVisible(sInfo.Q95_Performance_Performance)

                    If bWorked Then
                        If sInfo.CFNotSet_IsComponentParts Then
                            sInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsComponentParts = False
                        End If
                        bWorked = Not sInfo.CF_IsComponentParts
                    End If
                    If bWorked Then
                        If sInfo.CFNotSet_IsVinyl Then
                            sInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not sInfo.CF_IsVinyl
                    End If
                End If

                If Not bWorked Then
                    bWorked = sInfo.QV95_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso IsVisible(sInfo.Q95_Performance_Performance)

                    If bWorked Then
                        If sInfo.CFNotSet_IsComponentParts Then
                            sInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsComponentParts = False
                        End If
                        bWorked = Not sInfo.CF_IsComponentParts
                    End If
                    If bWorked Then
                        If sInfo.CFNotSet_IsVinyl Then
                            sInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not sInfo.CF_IsVinyl
                    End If
                End If

                If Not bWorked Then
                    bWorked = sInfo.QV95_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Dade County" AndAlso IsVisible(sInfo.Q95_Performance_Performance)

                    If bWorked Then
                        If sInfo.CFNotSet_IsComponentParts Then
                            sInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsComponentParts = False
                        End If
                        bWorked = Not sInfo.CF_IsComponentParts
                    End If
                    If bWorked Then
                        If sInfo.CFNotSet_IsVinyl Then
                            sInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not sInfo.CF_IsVinyl
                    End If
                End If

                If Not bWorked Then
                    bWorked = sInfo.QV95_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(sInfo.Q95_Performance_Performance)

                    If bWorked Then
                        If sInfo.CFNotSet_IsComponentParts Then
                            sInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsComponentParts = False
                        End If
                        bWorked = Not sInfo.CF_IsComponentParts
                    End If
                    If bWorked Then
                        If sInfo.CFNotSet_IsVinyl Then
                            sInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not sInfo.CF_IsVinyl
                    End If
                End If

                If Not bWorked Then
                    bWorked = sInfo.QV95_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso IsVisible(sInfo.Q95_Performance_Performance)

                    If bWorked Then
                        If sInfo.CFNotSet_IsComponentParts Then
                            sInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsComponentParts = False
                        End If
                        bWorked = Not sInfo.CF_IsComponentParts
                    End If
                    If bWorked Then
                        If sInfo.CFNotSet_IsVinyl Then
                            sInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not sInfo.CF_IsVinyl
                    End If
                End If

                If Not bWorked Then
                    bWorked = sInfo.QV95_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(sInfo.Q95_Performance_Performance)

                    If bWorked Then
                        If sInfo.CFNotSet_IsComponentParts Then
                            sInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsComponentParts = False
                        End If
                        bWorked = Not sInfo.CF_IsComponentParts
                    End If
                    If bWorked Then
                        If sInfo.CFNotSet_IsVinyl Then
                            sInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmcMull, m_iPriceBookID))
                            sInfo.CFNotSet_IsVinyl = False
                        End If
                        bWorked = Not sInfo.CF_IsVinyl
                    End If
                End If

                ' As with glass, the value from ReturnImpactRaisedPanelPrice is assigned outright
                ' and logged against the panel's index with SubUnitTypes.Panel.
                If bWorked Then
                    dOrigVal = CustomValue("ReturnImpactRaisedPanelPrice", New CustomPricingValueParam(pmcMull, m_iPriceBookID))
                    dVal = dOrigVal
                    pmcMull.SetPriceModValue("Impact Raised Panel", dVal)
                    Me.AddPricingHistory("Impact Raised Panel", dVal, windowCount, slabCount, SubUnitTypes.Panel, -1, "=", 86923, dOrigVal, False)
                End If
            Next

            'Unit Package
            bWorked = windowInfo.QV96_Unit_UnitPackageAnswer <> "No Package" AndAlso IsVisible(windowInfo.Q96_Unit_UnitPackage)


            ' Unit Package applies to any visible answer other than the literal "No Package",
            ' unless IsComponentParts holds for the unit.
            If bWorked Then
                ' This IsComponentParts cache lives on windowInfo, apart from the per-slab cache
                ' above, and is evaluated against pmcUnit rather than a sub-unit container.
                If windowInfo.CFNotSet_IsComponentParts Then
                    windowInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                    windowInfo.CFNotSet_IsComponentParts = False
                End If
                bWorked = Not windowInfo.CF_IsComponentParts
            End If

            ' Sets Unit Package to the routine's result. When the gate fails, any value already in
            ' the container is kept.
            If bWorked Then
                dOrigVal = CustomValue("ReturnUnitPackagePrice", New CustomPricingValueParam(pmcUnit, m_iPriceBookID))
                dVal = dOrigVal
                pmcUnit.SetPriceModValue("Unit Package", dVal)
                Me.AddPricingHistory("Unit Package", dVal, windowCount, -1, CType(-1, SubUnitTypes), -1, "=", 86924, dOrigVal, False)
            End If

            'Door Sill (Aliases - Sill - Group - Comp Parts Pricing)
            bWorked = wrapProps.QV97_CasingJambsTrim_DoorSillColorAnswer = "Clear Anodized" AndAlso IsVisible(wrapProps.Q97_CasingJambsTrim_DoorSillColor)

            ' Door Sill assigns the Sill modifier when the door sill colour is a visible "Clear
            ' Anodized" and the unit is an exterior door. The following alternatives test folding
            ' units, then the floor sill colour and sliding doors, then pivot doors that are not
            ' VistaLuxeAL.
            If bWorked Then
                If windowInfo.CFNotSet_IsExteriorDoor Then
                    windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                    windowInfo.CFNotSet_IsExteriorDoor = False
                End If
                bWorked = windowInfo.CF_IsExteriorDoor
            End If
            ' The same colour test is repeated, so this branch can pass only when the
            ' exterior-door condition was what failed above; IsFoldingDoorOrWindow then decides.
            If Not bWorked Then
                bWorked = wrapProps.QV97_CasingJambsTrim_DoorSillColorAnswer = "Clear Anodized" AndAlso IsVisible(wrapProps.Q97_CasingJambsTrim_DoorSillColor)

                If bWorked Then
                    If windowInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        windowInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bWorked = windowInfo.CF_IsFoldingDoorOrWindow
                End If
            End If
            If Not bWorked Then
                bWorked = wrapProps.QV98_CasingJambsTrim_FloorSillColorAnswer = "Clear Anodized" AndAlso IsVisible(wrapProps.Q98_CasingJambsTrim_FloorSillColor)

            End If
            If Not bWorked Then
                If windowInfo.CFNotSet_IsFSCSlidingDoor Then
                    windowInfo.CF_IsFSCSlidingDoor = CustomCondition("IsFSCSlidingDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                    windowInfo.CFNotSet_IsFSCSlidingDoor = False
                End If
                bWorked = windowInfo.CF_IsFSCSlidingDoor
            End If

            ' Pivot-door alternative: it needs the colour again, IsPivotDoor True and
            ' IsVistaLuxeAL False. IsVistaLuxeAL is evaluated only for pivot doors.
            If Not bWorked Then
                bWorked = wrapProps.QV97_CasingJambsTrim_DoorSillColorAnswer = "Clear Anodized" AndAlso IsVisible(wrapProps.Q97_CasingJambsTrim_DoorSillColor)

                If bWorked Then
                    If windowInfo.CFNotSet_IsPivotDoor Then
                        windowInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsPivotDoor = False
                    End If
                    bWorked = windowInfo.CF_IsPivotDoor
                End If
                If bWorked Then
                    If windowInfo.CFNotSet_IsVistaLuxeAL Then
                        windowInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bWorked = Not windowInfo.CF_IsVistaLuxeAL
                End If
            End If

            ' Assigns Sill outright from ReturnDoorSillColorPrice. This must stay ahead of the
            ' Sill block below, which adds to the current Sill value; reversing the order would
            ' let this assignment wipe out the added amount.
            If bWorked Then
                dOrigVal = CustomValue("ReturnDoorSillColorPrice", New CustomPricingValueParam(pmcUnit, m_iPriceBookID))
                dVal = dOrigVal
                pmcUnit.SetPriceModValue("Sill", dVal)
                Me.AddPricingHistory("Sill", dVal, windowCount, -1, CType(-1, SubUnitTypes), -1, "=", 86925, dOrigVal, False)
            End If

            'Sill (Aliases - All)
            bWorked = windowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
            ' Sill has four alternatives. Each needs operation "Outswing", a visible door sill
            ' answer of one of the two ADA-compliant values, an exterior door, a width condition,
            ' IsSubUnitIncludedFrame, and IsTeutonicEntranceDoor False. Through AndAlso, the door
            ' sill question is checked only after the operation test passed.
            bWorked = bWorked AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)

            If bWorked Then
                If windowInfo.CFNotSet_IsExteriorDoor Then
                    windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                    windowInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' The exterior-door result may already be cached from the Door Sill block, in
                ' which case no new CustomCondition call is made.
                bWorked = windowInfo.CF_IsExteriorDoor
            End If

            If bWorked Then
                If windowInfo.CFNotSet_IsOneWide Then
                    windowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                    windowInfo.CFNotSet_IsOneWide = False
                End If
                bWorked = windowInfo.CF_IsOneWide
            End If

            If bWorked Then
                If windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                    windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bWorked = windowInfo.CF_IsSubUnitIncludedFrame
            End If

            If bWorked Then
                If windowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                    windowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                    windowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                End If
                ' Inverted test: IsTeutonicEntranceDoor excludes the unit, while the three
                ' conditions before it must all be True.
                bWorked = Not windowInfo.CF_IsTeutonicEntranceDoor
            End If
            ' Second alternative: identical to the first except that the sill answer is "w/o
            ' Thermal Break".
            If Not bWorked Then
                bWorked = windowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bWorked = bWorked AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)

                If bWorked Then
                    If windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bWorked = windowInfo.CF_IsExteriorDoor
                End If

                If bWorked Then
                    If windowInfo.CFNotSet_IsOneWide Then
                        windowInfo.CF_IsOneWide = CustomCondition("IsOneWide", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsOneWide = False
                    End If
                    bWorked = windowInfo.CF_IsOneWide
                End If

                If bWorked Then
                    If windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bWorked = windowInfo.CF_IsSubUnitIncludedFrame
                End If

                If bWorked Then
                    If windowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        windowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    bWorked = Not windowInfo.CF_IsTeutonicEntranceDoor
                End If
            End If
            ' The third and fourth alternatives repeat both sill answers with IsThreeWide in place
            ' of IsOneWide. IsThreeWide is evaluated only after the exterior-door check in that
            ' branch passed.
            If Not bWorked Then
                bWorked = windowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bWorked = bWorked AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/ Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)

                If bWorked Then
                    If windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bWorked = windowInfo.CF_IsExteriorDoor
                End If

                If bWorked Then
                    If windowInfo.CFNotSet_IsThreeWide Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    bWorked = windowInfo.CF_IsThreeWide
                End If

                If bWorked Then
                    If windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bWorked = windowInfo.CF_IsSubUnitIncludedFrame
                End If

                If bWorked Then
                    If windowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        windowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    bWorked = Not windowInfo.CF_IsTeutonicEntranceDoor
                End If

            End If
            If Not bWorked Then
                bWorked = windowInfo.QV24_Unit_OperationAnswer = "Outswing" AndAlso IsVisible(windowInfo.Q24_Unit_Operation)
                bWorked = bWorked AndAlso wrapProps.QV99_CasingJambsTrim_DoorSillAnswer = "ADA-compliant w/o Thermal Break" AndAlso IsVisible(wrapProps.Q99_CasingJambsTrim_DoorSill)

                If bWorked Then
                    If windowInfo.CFNotSet_IsExteriorDoor Then
                        windowInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bWorked = windowInfo.CF_IsExteriorDoor
                End If

                If bWorked Then
                    If windowInfo.CFNotSet_IsThreeWide Then
                        windowInfo.CF_IsThreeWide = CustomCondition("IsThreeWide", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsThreeWide = False
                    End If
                    bWorked = windowInfo.CF_IsThreeWide
                End If

                If bWorked Then
                    If windowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        windowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bWorked = windowInfo.CF_IsSubUnitIncludedFrame
                End If

                If bWorked Then
                    If windowInfo.CFNotSet_IsTeutonicEntranceDoor Then
                        windowInfo.CF_IsTeutonicEntranceDoor = CustomCondition("IsTeutonicEntranceDoor", New CustomPricingConditionParam(pmcUnit, m_iPriceBookID))
                        windowInfo.CFNotSet_IsTeutonicEntranceDoor = False
                    End If
                    bWorked = Not windowInfo.CF_IsTeutonicEntranceDoor
                End If

            End If

            ' sKey1 is always "Outswing" here, because every alternative that can leave bWorked
            ' True required that operation answer. Every unit reaching this lookup therefore
            ' passes identical arguments.
            If bWorked Then
                sKey1 = windowInfo.QV24_Unit_OperationAnswer
                sKey2 = String.Empty
                sKey3 = "XD Handicap Sill Outswing 1Wide 2017"
                dOrigVal = DataAccess.LookupPricingAttr(sKey3, "0", sKey1, sKey2, m_iPriceBookID)
                ' Adds to, rather than replaces, the current Sill value. If Door Sill set Sill to
                ' 40 and the lookup returns 15, Sill becomes 55, and the history logs 55 with 15
                ' as the original amount and "+" as the operator. If Sill was never set, the sum
                ' starts from whatever GetPriceModValue returns for it.
                dVal = dOrigVal + pmcUnit.GetPriceModValue("Sill")
                pmcUnit.SetPriceModValue("Sill", dVal)
                Me.AddPricingHistory("Sill", dVal, windowCount, -1, CType(-1, SubUnitTypes), -1, "+", 86926, dOrigVal, False)
            End If
        Next windowCount
    End Sub
End Class
