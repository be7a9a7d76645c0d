' Applies two Price Book 7 rules, S74 and S75, to each window in a unit. Each rule tests every
' window against an OR of AND-chains built from named custom conditions, then writes price mods
' into that window's container in m_lUnitPriceMods and logs each write with AddPricingHistory. S74
' sets Venting from Oversized Venting and doubles it, and may also assign Additional Screen. S75
' assigns Venting from a custom value. The two rules share the per-window CF_/CFNotSet_ condition
' cache, so whichever runs first pays for each evaluation. Both write Venting by assignment, so
' when both fire for a window, the later rule's value is the one kept.
Imports WeltaRia.AVSAWrapping
Imports WeltaRia.SerializableAttributes
Imports WeltaRia.PKLibrary.ChildPartsLib
Imports WeltaRia.DataAccessTier
Imports VB = Microsoft.VisualBasic
Imports PKEnums = WeltaRia.PKLibrary.PKEnums
Imports WeltaRia

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Generated Methods"

#Region "PriceBook7"
    
    ''' <summary>
    ''' Rule S74 has two parts. First, Venting is set from the Oversized Venting mod and doubled for
    ''' oversized French or inswing French casements with an included frame. Second, Additional
    ''' Screen is set from a custom value when any of four casement, bay or bow chains holds.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S74(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
       ' Every read and write of price mods for the current window goes through this container,
       ' taken from m_lUnitPriceMods at the window's index.
       Dim oPriceModCon As PriceModContainer
       Dim oWindowInfo As WindowInfo_PB7
       Dim oWindowSet As WindowSetInfo_PB7 = Nothing
       Dim oGrilleAppInfo As GrilleAppInfo_PB7
       ' bCondition serves two tests in turn. It decides the Venting block first and is then
       ' overwritten to decide the Additional Screen block.
       Dim bCondition As Boolean
       
       ' Windows are matched by index, so m_lUnitPriceMods, lWinInfos and lGaInfos must each hold
       ' at least iWindowCount entries in the same window order. With a count of zero, nothing is
       ' changed or logged.
       For iWindows As Integer = 0 To iWindowCount - 1
          ' If m_lUnitPriceMods, lWinInfos or lGaInfos holds fewer than iWindowCount entries,
          ' indexing here throws and the rest of the windows are left unpriced.
          oPriceModCon = m_lUnitPriceMods(iWindows)
          oWindowInfo = lWinInfos(iWindows)
          oGrilleAppInfo = lGaInfos(iWindows)
          
          For iWindowSets As Integer = 0 To iWindowsetCount - 1
             If lWsInfos(iWindowSets).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                oWindowSet = lWsInfos(iWindowSets)
                Exit For
             End If
          Next
          
          ' Each condition is cached on the window info. While its CFNotSet flag is True, the
          ' first read calls CustomCondition, stores the result and clears the flag, and every
          ' later read uses the stored value. That value reflects the state at first evaluation,
          ' so price mods set afterwards by these rules do not change it. bCondition holds the
          ' running AND of the chain. Once it is False, the rest of the chain is skipped and those
          ' custom conditions are not evaluated by it.
          If oWindowInfo.CFNotSet_IsInswingFrenchCasement Then
             ' The condition is chosen by its name string. It receives this window's container and
             ' m_iPriceBookID wrapped in a new CustomPricingConditionParam.
             oWindowInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
             ' The flag is cleared only after the call returns. If CustomCondition throws, the
             ' flag stays True and the next read tries the evaluation again instead of using a
             ' stale stored value.
             oWindowInfo.CFNotSet_IsInswingFrenchCasement = False
          End If
          ' The first chain starts directly from the cached value. Every later step in the chain
          ' runs only while bCondition is still True.
          bCondition = oWindowInfo.CF_IsInswingFrenchCasement
          If bCondition Then
             If oWindowInfo.CFNotSet_IsInswgCSpricedAsCS Then
                oWindowInfo.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsInswgCSpricedAsCS = False
             End If
             ' The stored flag keeps the positive answer, and the negation happens only here. A
             ' window priced as CS ends this chain even when it is an inswing French casement.
             bCondition = Not oWindowInfo.CF_IsInswgCSpricedAsCS
          End If
          If bCondition Then
             ' This cached IsOversized value is shared with the screen chains below and with S75,
             ' which test its negation. The same evaluation serves both senses.
             If oWindowInfo.CFNotSet_IsOversized Then
                oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsOversized = False
             End If
             bCondition = oWindowInfo.CF_IsOversized
          End If
          If bCondition Then
             ' The frame check comes last in the chain, so it is evaluated only for oversized
             ' inswing French casements that are not priced as CS.
             If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
             End If
             bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
          End If
          ' Each Not bCondition block starts the next alternative. The overall test is an OR of
          ' AND-chains, and a later chain runs only when every earlier one ended False. The first
          ' chain needs IsInswingFrenchCasement, not IsInswgCSpricedAsCS, IsOversized and
          ' IsSubUnitIncludedFrame. This second chain needs IsFrenchCasement, IsOversized, not
          ' IsFrenchCSpricedAsCS and IsSubUnitIncludedFrame.
          If Not bCondition Then
             ' The second chain ignores bCondition's earlier value and starts over from
             ' IsFrenchCasement. A window that failed anywhere in the inswing chain can still
             ' qualify here.
             If oWindowInfo.CFNotSet_IsFrenchCasement Then
                oWindowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsFrenchCasement = False
             End If
             bCondition = oWindowInfo.CF_IsFrenchCasement
             If bCondition Then
                ' IsOversized is already cached if the first chain reached it. Otherwise it is
                ' evaluated now, so it is never called twice for a window.
                If oWindowInfo.CFNotSet_IsOversized Then
                   oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsOversized = False
                End If
                bCondition = oWindowInfo.CF_IsOversized
             End If
             If bCondition Then
                ' The negation here mirrors the inswing chain. An oversized French casement priced
                ' as CS is left without the Venting change.
                If oWindowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                   oWindowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                End If
                bCondition = Not oWindowInfo.CF_IsFrenchCSpricedAsCS
             End If
             If bCondition Then
                ' The frame condition is usually cached already when the first chain got this far.
                ' Otherwise, this is its first evaluation for the window.
                If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                   oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
             End If
          End If
          ' Example: an oversized inswing French casement with an included frame that is not
          ' priced as CS passes the first chain. The French chain is then skipped, and Venting is
          ' set.
          If bCondition Then
             
             'Set ModValues
             If True Then
                ' Venting is overwritten with the Oversized Venting mod and then doubled, not
                ' added to. For example, Oversized Venting 15 gives Venting 15, then 30. Any
                ' Venting value already in this window's container is replaced.
                Dim dblValue As Single = oPriceModCon.GetPriceModValue("Oversized Venting")
                Dim dblOriginal As Single = dblValue
                ' The assignment must happen before the multiply step, because that step reads
                ' Venting back from the container instead of reusing dblValue.
                oPriceModCon.SetPriceModValue("Venting", dblValue)
                ' The -1 arguments and the cast -1 SubUnitTypes fill the history's sub-unit fields
                ' with no specific sub-unit. The "=" operator records that Venting was assigned,
                ' and dblOriginal equals dblValue at this point.
                Me.AddPricingHistory("Venting", dblValue, iWindows, -1, CType(-1, SubUnitTypes), -1, "=", 85168, dblOriginal, False)
                
                ' The multiply step logs the factor 2 as its original value, while the first step
                ' logs the copied Oversized Venting value. Together the two history rows show the
                ' final Venting as an assignment followed by a multiply.
                dblValue = 0
                ' Starting from zero and adding 2 leaves the factor at exactly 2. That factor is
                ' what gets logged as this step's original value.
                dblValue += 2 'Manually coded
                dblOriginal = dblValue
                ' Venting is read back rather than taken from the previous dblValue, so the
                ' product is Oversized Venting times 2. Example: 12.5 becomes 25.
                dblValue *= oPriceModCon.GetPriceModValue("Venting")
                ' The doubled value replaces the assigned one. After this step, the container
                ' holds only the final Venting value.
                oPriceModCon.SetPriceModValue("Venting", dblValue)
                ' The "x" operator and the factor passed as dblOriginal let the history show this
                ' row as a multiply by 2 applied after the assignment row.
                Me.AddPricingHistory("Venting", dblValue, iWindows, -1, CType(-1, SubUnitTypes), -1, "x", 85169, dblOriginal, False)
             End If
             
          End If
          
          ' Only the first chain checks the screen answer and whether the screen question is
          ' visible. When this test fails, the three later chains still run. So a bay or bow unit
          ' answered "Prep Only" or "No Screen - No Prep" can still receive the Additional Screen
          ' mod.
          bCondition = oWindowInfo.QV67_HardwareAccessories_ScreenAnswer <> "Prep Only" AndAlso IsVisible(oWindowInfo.Q67_HardwareAccessories_Screen)
          ' Together with the line above, this requires a visible screen question whose answer is
          ' neither of the two excluded strings. Example: an answer of "No Screen - No Prep" makes
          ' bCondition False here.
          bCondition = bCondition AndAlso oWindowInfo.QV67_HardwareAccessories_ScreenAnswer <> "No Screen - No Prep" AndAlso IsVisible(oWindowInfo.Q67_HardwareAccessories_Screen)
          If bCondition Then
             ' MultiWideCasementPricing is cached on the window like the other conditions, so the
             ' second screen chain reuses this result instead of evaluating it again.
             If oWindowInfo.CFNotSet_MultiWideCasementPricing Then
                oWindowInfo.CF_MultiWideCasementPricing = CustomCondition("MultiWideCasementPricing", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_MultiWideCasementPricing = False
             End If
             bCondition = oWindowInfo.CF_MultiWideCasementPricing
          End If
          If bCondition Then
             ' IsCasement is evaluated here only for windows that pass the screen test and
             ' MultiWideCasementPricing. S75 may find it cached already.
             If oWindowInfo.CFNotSet_IsCasement Then
                oWindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsCasement = False
             End If
             bCondition = oWindowInfo.CF_IsCasement
          End If
          If bCondition Then
             If oWindowInfo.CFNotSet_IsOversized Then
                oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsOversized = False
             End If
             ' This chain wants a window that is not oversized, so a window that got the Venting
             ' doubling above can never pass it. The third and fourth chains still can, because
             ' they do not test IsOversized.
             bCondition = Not oWindowInfo.CF_IsOversized
          End If
          If bCondition Then
             If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
             End If
             ' IsSubUnitIncludedFrame may already be cached from the Venting chains. Then no
             ' custom condition is called here.
             bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
          End If
          If bCondition Then
             If oWindowInfo.CFNotSet_IsVistaLuxe Then
                oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsVistaLuxe = False
             End If
             ' A VistaLuxe window fails this chain. The stored flag holds the positive answer, and
             ' the negation is applied only at this point.
             bCondition = Not oWindowInfo.CF_IsVistaLuxe
          End If
          ' Second alternative: MultiWideCasementPricing, not IsVinyl, both IsCasementBay and
          ' IsCasementBow, IsCasement, not IsOversized, IsSubUnitIncludedFrame and not
          ' IsVistaLuxe. All must hold at once.
          If Not bCondition Then
             ' This starts the second alternative from a fresh bCondition. It skips the
             ' screen-answer and visibility test that the first chain required.
             If oWindowInfo.CFNotSet_MultiWideCasementPricing Then
                oWindowInfo.CF_MultiWideCasementPricing = CustomCondition("MultiWideCasementPricing", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_MultiWideCasementPricing = False
             End If
             bCondition = oWindowInfo.CF_MultiWideCasementPricing
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                   oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVinyl = False
                End If
                ' IsVinyl is cached the first time any screen chain reaches it. The bay and bow
                ' chains below reuse the stored value.
                bCondition = Not oWindowInfo.CF_IsVinyl
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsCasementBay Then
                   oWindowInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsCasementBay = False
                End If
                ' A window must be a casement bay here and also a casement bow in the next step.
                ' Either condition being False ends this alternative.
                bCondition = oWindowInfo.CF_IsCasementBay
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsCasementBow Then
                   oWindowInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsCasementBow = False
                End If
                bCondition = oWindowInfo.CF_IsCasementBow
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsCasement Then
                   oWindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsCasement = False
                End If
                ' IsCasement comes after the bay and bow checks in this chain, unlike the first
                ' chain, where it comes before them.
                bCondition = oWindowInfo.CF_IsCasement
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsOversized Then
                   oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsOversized = False
                End If
                ' Negated as in the first screen chain. The cached IsOversized value is reused if
                ' any earlier chain evaluated it.
                bCondition = Not oWindowInfo.CF_IsOversized
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                   oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVistaLuxe Then
                   oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVistaLuxe = False
                End If
                ' Only after every step above holds does bCondition stay True. That skips the two
                ' remaining chains and assigns Additional Screen.
                bCondition = Not oWindowInfo.CF_IsVistaLuxe
             End If
          End If
          ' Third alternative, for standard-size bay units: not IsVinyl, IsCasementBay,
          ' IsStandardSizeBay, IsSubUnitIncludedFrame and not IsVistaLuxe. Neither the screen
          ' answer nor MultiWideCasementPricing is checked.
          If Not bCondition Then
             ' The third alternative opens with the vinyl check. A vinyl window fails here before
             ' any bay condition is evaluated.
             If oWindowInfo.CFNotSet_IsVinyl Then
                oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsVinyl = False
             End If
             bCondition = Not oWindowInfo.CF_IsVinyl
             If bCondition Then
                If oWindowInfo.CFNotSet_IsCasementBay Then
                   oWindowInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsCasementBay = False
                End If
                ' IsCasementBay is probably cached already if the second chain got past IsVinyl.
                bCondition = oWindowInfo.CF_IsCasementBay
             End If
             If bCondition Then
                ' IsStandardSizeBay is evaluated only here in S74, and only for non-vinyl casement
                ' bays that reached this point.
                If oWindowInfo.CFNotSet_IsStandardSizeBay Then
                   oWindowInfo.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsStandardSizeBay = False
                End If
                bCondition = oWindowInfo.CF_IsStandardSizeBay
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                   oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                ' The included-frame requirement appears in every Additional Screen chain, so a
                ' window without it can never get Additional Screen from this rule.
                bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVistaLuxe Then
                   oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVistaLuxe = False
                End If
                ' A False result here leaves bCondition False, and the bow chain below gets its
                ' turn.
                bCondition = Not oWindowInfo.CF_IsVistaLuxe
             End If
          End If
          ' Fourth alternative: the same test as the bay chain, but using IsCasementBow and
          ' IsStandardSizeBow.
          If Not bCondition Then
             ' The bow chain repeats the vinyl test with the cached value. IsVinyl is still
             ' computed at most once per window.
             If oWindowInfo.CFNotSet_IsVinyl Then
                oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsVinyl = False
             End If
             bCondition = Not oWindowInfo.CF_IsVinyl
             If bCondition Then
                If oWindowInfo.CFNotSet_IsCasementBow Then
                   oWindowInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsCasementBow = False
                End If
                bCondition = oWindowInfo.CF_IsCasementBow
             End If
             If bCondition Then
                ' IsStandardSizeBow is used only in this chain. A bow window that is not standard
                ' size fails here.
                If oWindowInfo.CFNotSet_IsStandardSizeBow Then
                   oWindowInfo.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsStandardSizeBow = False
                End If
                bCondition = oWindowInfo.CF_IsStandardSizeBow
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                   oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVistaLuxe Then
                   oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVistaLuxe = False
                End If
                ' This is the last alternative. If it ends False, Additional Screen is left as it
                ' was for this window.
                bCondition = Not oWindowInfo.CF_IsVistaLuxe
             End If
          End If
          ' Example: a visible screen question answered with neither excluded string may still
          ' fail the first chain. If so, a non-vinyl, standard-size casement bay with an included
          ' frame that is not VistaLuxe passes the third chain and gets Additional Screen.
          If bCondition Then
             
             'Set ModValues
             If True Then
                ' Additional Screen is assigned the custom value outright. Whatever
                ' ReturnExtraVentScreenAdd returns, zero included, replaces any earlier Additional
                ' Screen mod for this window.
                Dim dblValue As Single = CustomValue("ReturnExtraVentScreenAdd", New CustomPricingValueParam(oPriceModCon, m_iPriceBookID))
                ' Since the value is assigned directly, the logged original equals the new value.
                Dim dblOriginal As Single = dblValue
                ' Only the custom value decides the result. No earlier Additional Screen mod takes
                ' part in it.
                oPriceModCon.SetPriceModValue("Additional Screen", dblValue)
                ' The "=" operator marks this history row as an assignment, in the same way as the
                ' first Venting row in this method.
                Me.AddPricingHistory("Additional Screen", dblValue, iWindows, -1, CType(-1, SubUnitTypes), -1, "=", 85170, dblOriginal, False)
             End If
             
          End If
          
       Next
       
    End Sub
    
    ''' <summary>
    ''' Rule S75 assigns Venting from the ReturnExtraVentHrdwAdd custom value when any of five
    ''' AND-chains holds, and leaves Additional Screen alone. If the same window info objects
    ''' already went through S74, the conditions cached there are reused here rather than evaluated
    ''' again.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S75(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
       ' S75 declares the same per-window locals as S74 and uses them in the same way.
       Dim oPriceModCon As PriceModContainer
       Dim oWindowInfo As WindowInfo_PB7
       Dim oWindowSet As WindowSetInfo_PB7 = Nothing
       Dim oGrilleAppInfo As GrilleAppInfo_PB7
       Dim bCondition As Boolean
       
       ' S75 indexes m_lUnitPriceMods, lWinInfos and lGaInfos in step, as S74 does. All three must
       ' be in the same window order with at least iWindowCount entries, and a count of zero does
       ' nothing.
       For iWindows As Integer = 0 To iWindowCount - 1
          oPriceModCon = m_lUnitPriceMods(iWindows)
          oWindowInfo = lWinInfos(iWindows)
          oGrilleAppInfo = lGaInfos(iWindows)
          
          For iWindowSets As Integer = 0 To iWindowsetCount - 1
             If lWsInfos(iWindowSets).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                oWindowSet = lWsInfos(iWindowSets)
                Exit For
             End If
          Next
          
          ' First alternative: IsCasement, not IsForgent, not IsOversized, IsSubUnitIncludedFrame,
          ' not IsVistaLuxe and MultiWideCasementPricing.
          If oWindowInfo.CFNotSet_IsCasement Then
             ' If S74 already ran on these window info objects, IsCasement may be cached from its
             ' screen chains. Then the flag is False and no call is made.
             oWindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
             oWindowInfo.CFNotSet_IsCasement = False
          End If
          ' S75 has no screen or answer test before its first chain. The first step reads
          ' IsCasement directly.
          bCondition = oWindowInfo.CF_IsCasement
          If bCondition Then
             If oWindowInfo.CFNotSet_IsForgent Then
                oWindowInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsForgent = False
             End If
             ' IsForgent is checked only in S75, in the first and fifth chains. A window for which
             ' it is True fails both of those chains.
             bCondition = Not oWindowInfo.CF_IsForgent
          End If
          If bCondition Then
             If oWindowInfo.CFNotSet_IsOversized Then
                oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsOversized = False
             End If
             ' Like the S74 screen chains, S75 wants a window that is not oversized. The same
             ' cached IsOversized value is read in its negated sense.
             bCondition = Not oWindowInfo.CF_IsOversized
          End If
          If bCondition Then
             If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
             End If
             bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
          End If
          If bCondition Then
             If oWindowInfo.CFNotSet_IsVistaLuxe Then
                oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsVistaLuxe = False
             End If
             bCondition = Not oWindowInfo.CF_IsVistaLuxe
          End If
          If bCondition Then
             If oWindowInfo.CFNotSet_MultiWideCasementPricing Then
                oWindowInfo.CF_MultiWideCasementPricing = CustomCondition("MultiWideCasementPricing", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_MultiWideCasementPricing = False
             End If
             ' MultiWideCasementPricing comes last in this chain, not first as in S74. Its cached
             ' value is shared with S74 either way.
             bCondition = oWindowInfo.CF_MultiWideCasementPricing
          End If
          ' Second alternative: IsCasement together with both IsCasementBay and IsCasementBow, not
          ' IsOversized, IsSubUnitIncludedFrame, not IsVinyl, not IsVistaLuxe and
          ' MultiWideCasementPricing.
          If Not bCondition Then
             ' The second alternative starts over from IsCasement, which is already cached from
             ' the first chain's opening step.
             If oWindowInfo.CFNotSet_IsCasement Then
                oWindowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsCasement = False
             End If
             bCondition = oWindowInfo.CF_IsCasement
             If bCondition Then
                If oWindowInfo.CFNotSet_IsCasementBay Then
                   oWindowInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsCasementBay = False
                End If
                ' As in S74's second screen chain, the window must satisfy both IsCasementBay and
                ' the next step's IsCasementBow.
                bCondition = oWindowInfo.CF_IsCasementBay
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsCasementBow Then
                   oWindowInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsCasementBow = False
                End If
                bCondition = oWindowInfo.CF_IsCasementBow
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsOversized Then
                   oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsOversized = False
                End If
                bCondition = Not oWindowInfo.CF_IsOversized
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                   oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                   oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVinyl = False
                End If
                ' IsVinyl is checked late in this chain. It is evaluated only for windows that
                ' have passed every casement, size and frame step above.
                bCondition = Not oWindowInfo.CF_IsVinyl
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVistaLuxe Then
                   oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVistaLuxe = False
                End If
                bCondition = Not oWindowInfo.CF_IsVistaLuxe
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_MultiWideCasementPricing Then
                   oWindowInfo.CF_MultiWideCasementPricing = CustomCondition("MultiWideCasementPricing", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_MultiWideCasementPricing = False
                End If
                ' Unlike the first chain, this one does not test IsForgent. A window rejected only
                ' for IsForgent can still pass here.
                bCondition = oWindowInfo.CF_MultiWideCasementPricing
             End If
          End If
          ' Third alternative, for standard-size bay units: IsCasementBay, IsStandardSizeBay,
          ' IsSubUnitIncludedFrame, not IsVinyl and not IsVistaLuxe. IsCasement is not checked.
          If Not bCondition Then
             ' The third alternative tests neither IsCasement nor MultiWideCasementPricing. It
             ' opens with the bay condition instead.
             If oWindowInfo.CFNotSet_IsCasementBay Then
                oWindowInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsCasementBay = False
             End If
             bCondition = oWindowInfo.CF_IsCasementBay
             If bCondition Then
                If oWindowInfo.CFNotSet_IsStandardSizeBay Then
                   oWindowInfo.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsStandardSizeBay = False
                End If
                ' If S74 evaluated IsStandardSizeBay first, its stored result is reused here
                ' unchanged.
                bCondition = oWindowInfo.CF_IsStandardSizeBay
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                   oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                   oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oWindowInfo.CF_IsVinyl
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVistaLuxe Then
                   oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVistaLuxe = False
                End If
                ' A True result skips the bow chain and the hinging chain and goes straight to the
                ' Venting assignment.
                bCondition = Not oWindowInfo.CF_IsVistaLuxe
             End If
          End If
          ' Fourth alternative: the same test as the bay chain, but using IsCasementBow and
          ' IsStandardSizeBow.
          If Not bCondition Then
             ' The bow chain has the same steps as the bay chain above it, each read through the
             ' same per-window cache.
             If oWindowInfo.CFNotSet_IsCasementBow Then
                oWindowInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                oWindowInfo.CFNotSet_IsCasementBow = False
             End If
             bCondition = oWindowInfo.CF_IsCasementBow
             If bCondition Then
                If oWindowInfo.CFNotSet_IsStandardSizeBow Then
                   oWindowInfo.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsStandardSizeBow = False
                End If
                bCondition = oWindowInfo.CF_IsStandardSizeBow
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                   oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVinyl Then
                   oWindowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oWindowInfo.CF_IsVinyl
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVistaLuxe Then
                   oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVistaLuxe = False
                End If
                ' If this ends False, only the hinging-based fifth chain is left to try.
                bCondition = Not oWindowInfo.CF_IsVistaLuxe
             End If
          End If
          If Not bCondition Then
             ' Fifth alternative: the Hinging answer must equal "V" and its question must be
             ' visible. Then it needs IsAwning, not IsForgent, not IsOversized,
             ' IsOversizedAwnPricedAsPicture, IsSubUnitIncludedFrame and not IsVistaLuxe. If the
             ' question is hidden, this chain fails whatever the stored answer is.
             bCondition = oWindowInfo.QV20_Unit_HingingAnswer = "V" AndAlso IsVisible(oWindowInfo.Q20_Unit_Hinging)
             If bCondition Then
                If oWindowInfo.CFNotSet_IsAwning Then
                   oWindowInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsAwning = False
                End If
                ' IsAwning is used only by this chain. It is evaluated only when the hinging
                ' answer and visibility test pass.
                bCondition = oWindowInfo.CF_IsAwning
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsForgent Then
                   oWindowInfo.CF_IsForgent = CustomCondition("IsForgent", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsForgent = False
                End If
                bCondition = Not oWindowInfo.CF_IsForgent
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsOversized Then
                   oWindowInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsOversized = False
                End If
                ' Together with the next step, this requires IsOversized to be False and
                ' IsOversizedAwnPricedAsPicture to be True. Each is a separately cached custom
                ' condition.
                bCondition = Not oWindowInfo.CF_IsOversized
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                   oWindowInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                ' This condition is evaluated only for awnings that are not IsForgent and not
                ' oversized, so it is cached for those windows only.
                bCondition = oWindowInfo.CF_IsOversizedAwnPricedAsPicture
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsSubUnitIncludedFrame Then
                   oWindowInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = oWindowInfo.CF_IsSubUnitIncludedFrame
             End If
             If bCondition Then
                If oWindowInfo.CFNotSet_IsVistaLuxe Then
                   oWindowInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModCon, m_iPriceBookID))
                   oWindowInfo.CFNotSet_IsVistaLuxe = False
                End If
                ' This is the final step of the last alternative. Its result alone decides whether
                ' Venting is assigned for windows that reach it.
                bCondition = Not oWindowInfo.CF_IsVistaLuxe
             End If
          End If
          ' Example: an awning whose visible hinging answer is "V" passes the fifth chain when
          ' IsForgent, IsOversized and IsVistaLuxe are False and the other three conditions are
          ' True. Venting is then assigned.
          If bCondition Then
             
             'Set ModValues
             If True Then
                ' The custom value gets this window's container and m_iPriceBookID, as the
                ' conditions do. It is computed only for windows that passed one of the chains.
                Dim dblValue As Single = CustomValue("ReturnExtraVentHrdwAdd", New CustomPricingValueParam(oPriceModCon, m_iPriceBookID))
                Dim dblOriginal As Single = dblValue
                ' Venting is assigned, not added to. If S74 or another rule already set Venting
                ' for this window, that value is replaced. Which value is kept depends on the
                ' order in which the rules run.
                oPriceModCon.SetPriceModValue("Venting", dblValue)
                ' The history row logs an assignment whose original value equals the stored value.
                ' That matches S74's Additional Screen row.
                Me.AddPricingHistory("Venting", dblValue, iWindows, -1, CType(-1, SubUnitTypes), -1, "=", 85171, dblOriginal, False)
             End If
             
          End If
          
       Next
       
    End Sub
#End Region
#End Region
			
End Class
