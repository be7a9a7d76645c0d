' Works out the "Non-Standard Screen Size" price modifier for each window of a style 57 mulled
' unit. For each window index it takes the matching price-mod container and window info and finds
' the window set that holds the window. It then runs six independent rule blocks: five wrap-screen
' woods, then Full Screen. Each block tries custom sizing 2, then 3, then 4, and succeeds on the
' first attempt whose answer checks pass and whose custom conditions are all false. A successful
' block looks up a worksheet value by unit type, stores it on the container and logs a history
' entry.
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.VSAAttributes.VSAAttributes
Imports WeltaRia.VSAConstants.VSAConstants
Imports System.Math
Imports WeltaRia.Interface
Imports VB=WeltaRia.Interface.VB

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
#Region "Price Book Modifiers"

    'JIT compilation for PriceBook Modifiers...
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S57(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8(), ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())

        'Style 57 = Standard Mulled Window - Area
        Dim dArea As Single
        Dim oGa As GrilleAppInfo_PB8
        ' sFilterQuestion, sFilterQuestion2 and sWorksheetCell are the three lookup keys passed to
        ' DataAccess.LookupPricingAttr. Each successful block refills all three right before its
        ' call, so no key from one block carries into another.
        Dim sFilterQuestion As String
        Dim sFilterQuestion2 As String
        Dim sWorksheetCell As String
        ' bIsCondTrue is the one running verdict shared by every rule. Each block reassigns it
        ' from scratch in its sizing-2 attempt, so the result of one screen-type block never leaks
        ' into the next.
        Dim bIsCondTrue As Boolean
        ' Holds the container for the current window. It receives the modifier value and is also
        ' passed into every CustomCondition call, so the conditions examine the same unit that is
        ' being priced.
        Dim pc As PriceModContainer
        Dim oWinInfo As WindowInfo_PB8
        ' Set to Nothing only once, before the loop, and not reset for each window. A window found
        ' in no set therefore keeps the set matched for the previous window; for the first window
        ' it stays Nothing.
        Dim wsInfo As WindowSetInfo_PB8 = Nothing

        ' Walks three parallel collections by index. m_lUnitPriceMods, lWinInfos and lGaInfos must
        ' each hold at least iWindowCount entries in the same window order, and the two arrays
        ' throw IndexOutOfRangeException if they are shorter. With iWindowCount = 0 the body never
        ' runs and no container is touched.
        For iWinIdx As Integer = 0 To iWindowCount - 1
            ' The container at this index belongs to the current window, so a modifier set below
            ' applies only to that window.
            pc = m_lUnitPriceMods.Item(iWinIdx)
            oWinInfo = lWinInfos(iWinIdx)
            oGa = lGaInfos(iWinIdx)
            'Set WindowSet info ...
            For i As Integer = 0 To iWindowsetCount - 1
                ' Linear search over the first iWindowsetCount sets. The first set whose Windows
                ' collection contains this window's oWindow wins, and Exit For stops the search.
                ' For example, if sets 0 and 1 both list the window, wsInfo becomes lWsInfos(0).
                If lWsInfos(i).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    wsInfo = lWsInfos(i)
                    Exit For
                End If
            Next

            'Screen Type (D67) = Mahogany Wrap Screen AND Custom Sizing = 2, 3 or 4 AND Unit Size (D17) <> Oversized
            bIsCondTrue = (oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Answer checks for the Mahogany sizing-2 attempt. The screen answer must equal
            ' "Mahogany Wrap Screen" and the screen question must be visible. AndAlso
            ' short-circuits, so IsVisible is called only after the sizing, size and answer tests
            ' have all passed.
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Mahogany Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' The custom conditions are consulted only after the answer checks pass, and any one
            ' of them that is true vetoes this attempt.
            If bIsCondTrue Then
                ' Lazy cache. While the CFNotSet flag is true, CustomCondition runs with this
                ' window's container and price book, its result is stored in
                ' CF_IsOversizedAwnPricedAsPicture, and the flag is cleared. Any later check of
                ' the same condition on this window info then reads the stored value without
                ' calling CustomCondition again.
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                ' A true condition excludes the window, so the verdict takes its negation.
                bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
            End If
            If bIsCondTrue Then
                ' Second veto, reached only when the first condition came back false. Because of
                ' this order, IsOversizedCsPricedAsPicture is neither evaluated nor cached for a
                ' window already excluded by the first condition.
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
            End If
            If bIsCondTrue Then
                ' Third veto, IsSpecialRadius, cached in the same way. The attempt passes only if
                ' all three cached results are false.
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
            End If
            ' Fallback attempt with custom sizing 3. It runs whenever the sizing-2 attempt failed,
            ' either on an answer check or on a veto. A window with sizing 2 fails here at the
            ' first clause, so its vetoes are not re-read. Example: sizing 3, size not
            ' "Oversized", a visible "Mahogany Wrap Screen" and all three conditions false means
            ' the first attempt fails and this one passes.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Mahogany Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    ' For a sizing-3 window the sizing-2 attempt stopped before its custom checks.
                    ' This may therefore be the first evaluation for the window, unless the flag
                    ' was already cleared on this window info.
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
                End If
            End If
            ' Last fallback, custom sizing 4, with the same answer checks and vetoes. If it also
            ' fails, the block leaves pc unchanged. Sizing values other than 2, 3 and 4, such as 0
            ' or 1, fail all three attempts.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Mahogany Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
                End If
            End If
            ' Reached only when one of the three attempts passed every check. The value is not
            ' computed from dimensions. It is read from the named worksheet cell with "0" as the
            ' second key, the unit type answer as the first filter and an empty second filter, all
            ' within m_iPriceBookID.
            If bIsCondTrue Then
                sFilterQuestion = oWinInfo.QV39_Unit_UnitTypeAnswer
                sFilterQuestion2 = String.Empty
                sWorksheetCell = "Non-Std Screen - Window 2017."
                ' The lookup returns a Single that is stored as is, with no rounding, scaling or
                ' range check applied here.
                Dim dVal40 As Single = DataAccess.LookupPricingAttr(sWorksheetCell, "0", sFilterQuestion, sFilterQuestion2, m_iPriceBookID)
                ' dArea is only a copy of the looked-up value and is used solely as an argument to
                ' AddPricingHistory.
                dArea = dVal40

                ' Every block writes under this same modifier name. The screen answer can equal
                ' only one of the six strings tested, so at most one block per window reaches a
                ' SetPriceModValue call.
                pc.SetPriceModValue("Non-Standard Screen Size", dVal40)
                ' Records the value against this window index, passing "=" and the block-specific
                ' number 87226. Each block passes its own number, from 87226 through 87231, which
                ' lets a history entry be traced to the rule that produced it. The three -1
                ' arguments are the same in every block.
                AddPricingHistory("Non-Standard Screen Size", dVal40, iWinIdx, -1, -1, -1, "=", 87226, dArea, False)
            End If

            'Screen Type (D67) = Fir Wrap Screen AND Custom Sizing = 2, 3 or 4 AND Unit Size (D17) <> Oversized
            bIsCondTrue = (oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Fir block: the same structure as the Mahogany block, with only the screen answer
            ' changed. Its sizing-2 line reassigns the verdict, so nothing decided in the Mahogany
            ' block affects it.
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Fir Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' In this call the Mahogany block cannot have evaluated these conditions for a Fir
            ' window, because its screen check failed. The flag may still be cleared from earlier
            ' work on the same window info, and then the stored value is used.
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
            End If
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
            End If
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
            End If
            ' Sizing-3 fallback for Fir, entered on any failure of the attempt above.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Fir Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
                End If
            End If
            ' Sizing-4 fallback for Fir. When all three attempts fail, this block sets nothing.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Fir Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
                End If
            End If
            ' The Fir block uses the same worksheet cell and unit-type filter as the Mahogany
            ' block, so both screens yield the same value for a given unit type.
            If bIsCondTrue Then
                sFilterQuestion = oWinInfo.QV39_Unit_UnitTypeAnswer
                sFilterQuestion2 = String.Empty
                sWorksheetCell = "Non-Std Screen - Window 2017."
                Dim dVal40 As Single = DataAccess.LookupPricingAttr(sWorksheetCell, "0", sFilterQuestion, sFilterQuestion2, m_iPriceBookID)
                dArea = dVal40

                pc.SetPriceModValue("Non-Standard Screen Size", dVal40)
                ' Only the history number, 87227, distinguishes a Fir result from the other
                ' wrap-screen rules.
                AddPricingHistory("Non-Standard Screen Size", dVal40, iWinIdx, -1, -1, -1, "=", 87227, dArea, False)
            End If

            'Screen Type (D67) = Maple Wrap Screen AND Custom Sizing = 2, 3 or 4 AND Unit Size (D17) <> Oversized
            bIsCondTrue = (oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Maple block: the sizing-2 attempt requires a visible "Maple Wrap Screen" answer
            ' alongside the sizing and non-oversized checks.
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Maple Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' Uses the same three vetoes in the same order, sharing the cached results with every
            ' other wrap-screen block.
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
            End If
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
            End If
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
            End If
            ' Sizing-3 fallback for Maple.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Maple Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
                End If
            End If
            ' Sizing-4 fallback for Maple. If it fails, bIsCondTrue stays false and the lookup
            ' below is skipped.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Maple Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
                End If
            End If
            ' The lookup runs only for a Maple window that passed one attempt, and it queries the
            ' same cell and keys as the other wrap-screen blocks.
            If bIsCondTrue Then
                sFilterQuestion = oWinInfo.QV39_Unit_UnitTypeAnswer
                sFilterQuestion2 = String.Empty
                sWorksheetCell = "Non-Std Screen - Window 2017."
                Dim dVal40 As Single = DataAccess.LookupPricingAttr(sWorksheetCell, "0", sFilterQuestion, sFilterQuestion2, m_iPriceBookID)
                dArea = dVal40

                pc.SetPriceModValue("Non-Standard Screen Size", dVal40)
                ' History number 87228 marks the Maple rule.
                AddPricingHistory("Non-Standard Screen Size", dVal40, iWinIdx, -1, -1, -1, "=", 87228, dArea, False)
            End If

            'Screen Type (D67) = Alder Wrap Screen AND Custom Sizing = 2, 3 or 4 AND Unit Size (D17) <> Oversized
            bIsCondTrue = (oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Alder block: the sizing-2 attempt checks for a visible "Alder Wrap Screen" answer.
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Alder Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' Veto chain as above. A true IsOversizedAwnPricedAsPicture ends this attempt without
            ' evaluating the other two conditions.
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
            End If
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
            End If
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
            End If
            ' Sizing-3 fallback for Alder.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Alder Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
                End If
            End If
            ' Sizing-4 fallback for Alder.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Alder Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
                End If
            End If
            ' Writes the same worksheet value as the other wrap-screen rules for a passing Alder
            ' window.
            If bIsCondTrue Then
                sFilterQuestion = oWinInfo.QV39_Unit_UnitTypeAnswer
                sFilterQuestion2 = String.Empty
                sWorksheetCell = "Non-Std Screen - Window 2017."
                Dim dVal40 As Single = DataAccess.LookupPricingAttr(sWorksheetCell, "0", sFilterQuestion, sFilterQuestion2, m_iPriceBookID)
                dArea = dVal40

                pc.SetPriceModValue("Non-Standard Screen Size", dVal40)
                ' History number 87229 marks the Alder rule.
                AddPricingHistory("Non-Standard Screen Size", dVal40, iWinIdx, -1, -1, -1, "=", 87229, dArea, False)
            End If

            'Screen Type (D67) = Pine Wrap Screen AND Custom Sizing = 2, 3 or 4 AND Unit Size (D17) <> Oversized
            bIsCondTrue = (oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Pine block, the last wrap-screen rule. It needs a visible "Pine Wrap Screen" answer.
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pine Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' The vetoes are read from the cache when they were already evaluated for this window
            ' info.
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                    oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
            End If
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                    oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
            End If
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
            End If
            ' Sizing-3 fallback for Pine.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pine Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
                End If
            End If
            ' Sizing-4 fallback for Pine.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Pine Wrap Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWinInfo.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedAwnPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        oWinInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsOversizedCsPricedAsPicture))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSpecialRadius))
                End If
            End If
            ' A passing Pine window gets the same lookup as the other wrap-screen rules.
            If bIsCondTrue Then
                sFilterQuestion = oWinInfo.QV39_Unit_UnitTypeAnswer
                sFilterQuestion2 = String.Empty
                sWorksheetCell = "Non-Std Screen - Window 2017."
                Dim dVal40 As Single = DataAccess.LookupPricingAttr(sWorksheetCell, "0", sFilterQuestion, sFilterQuestion2, m_iPriceBookID)
                dArea = dVal40

                pc.SetPriceModValue("Non-Standard Screen Size", dVal40)
                ' History number 87230 marks the Pine rule.
                AddPricingHistory("Non-Standard Screen Size", dVal40, iWinIdx, -1, -1, -1, "=", 87230, dArea, False)
            End If

            'Screen Type (D67) = Full Screen AND Custom Sizing = 2, 3 or 4 AND Sash Split (D75) <> Custom AND Sash Split (D75) <> Cottage 2/5 - 3/5 AND Model (D35) <> Magnum, Old World Classic, Majesta AND Unit Size (D17) <> Oversized
            bIsCondTrue = (oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.DV75_SashSplitAnswer <> "Custom" AndAlso IsVisible(oWinInfo.D75_SashSplit))
            ' The Full Screen rule adds exclusions. The sash-split answer must be visible and
            ' differ from "Custom" and from the cottage split value tested here. Because each
            ' exclusion is ANDed with IsVisible, a hidden sash-split question makes the rule fail
            ' rather than skip that exclusion.
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.DV75_SashSplitAnswer <> "Cottage 2/5 - 3/50.6") AndAlso IsVisible(oWinInfo.D75_SashSplit)
            ' The model question must be visible and its answer must differ from each of the three
            ' listed models. A hidden model question fails the rule. A model of "Magnum" stops it
            ' here, and the checks that follow short-circuit.
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV35_Unit_ModelAnswer <> "Magnum") AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic") AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV35_Unit_ModelAnswer <> "Majesta") AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
            ' Like the wrap-screen rules, the nominal-size test has no visibility requirement.
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' The screen answer is tested last here, whereas the wrap-screen blocks test it right
            ' after sizing. The order changes only which checks run, not the outcome.
            bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
            ' Full Screen uses its own vetoes, IsVinyl, IsExteriorDoor and IsSlidingDoor,
            ' evaluated in that order. Each runs only if the one before it was false, and each
            ' follows the same CFNotSet lazy-cache pattern with its own flag.
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' A true IsVinyl excludes the window from this attempt, and the two door
                ' conditions are then neither evaluated nor cached.
                bIsCondTrue = Not ((oWinInfo.CF_IsVinyl))
            End If
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' A true IsExteriorDoor excludes the window as well.
                bIsCondTrue = Not ((oWinInfo.CF_IsExteriorDoor))
            End If
            If bIsCondTrue Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pc, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' IsSlidingDoor is the final veto. The attempt passes only when all three
                ' conditions are false.
                bIsCondTrue = Not ((oWinInfo.CF_IsSlidingDoor))
            End If
            ' Sizing-3 fallback, repeating every sash-split, model, size and screen check together
            ' with the same three vetoes.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.DV75_SashSplitAnswer <> "Custom" AndAlso IsVisible(oWinInfo.D75_SashSplit))
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.DV75_SashSplitAnswer <> "Cottage 2/5 - 3/50.6") AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV35_Unit_ModelAnswer <> "Magnum") AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic") AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV35_Unit_ModelAnswer <> "Majesta") AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    ' Reads the cached IsVinyl when an earlier attempt already evaluated it for
                    ' this window info.
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsVinyl))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsExteriorDoor))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSlidingDoor))
                End If
            End If
            ' Sizing-4 fallback. A window whose sizing is not 2, 3 or 4 never reaches the vetoes
            ' in any attempt.
            If Not bIsCondTrue Then
                bIsCondTrue = (oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.DV75_SashSplitAnswer <> "Custom" AndAlso IsVisible(oWinInfo.D75_SashSplit))
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.DV75_SashSplitAnswer <> "Cottage 2/5 - 3/50.6") AndAlso IsVisible(oWinInfo.D75_SashSplit)
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV35_Unit_ModelAnswer <> "Magnum") AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV35_Unit_ModelAnswer <> "Old World Classic") AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV35_Unit_ModelAnswer <> "Majesta") AndAlso IsVisible(oWinInfo.Q35_Unit_Model)
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bIsCondTrue = bIsCondTrue AndAlso (oWinInfo.QV67_HardwareAccessories_ScreenAnswer = "Full Screen") AndAlso IsVisible(oWinInfo.Q67_HardwareAccessories_Screen)
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsVinyl))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsExteriorDoor))
                End If
                If bIsCondTrue Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(pc, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsCondTrue = Not ((oWinInfo.CF_IsSlidingDoor))
                End If
            End If
            ' Uses the same worksheet cell and unit-type filter as the wrap-screen rules, so a
            ' Full Screen window and a wrap-screen window of the same unit type get the same
            ' value.
            If bIsCondTrue Then
                sFilterQuestion = oWinInfo.QV39_Unit_UnitTypeAnswer
                sFilterQuestion2 = String.Empty
                sWorksheetCell = "Non-Std Screen - Window 2017."
                Dim dVal40 As Single = DataAccess.LookupPricingAttr(sWorksheetCell, "0", sFilterQuestion, sFilterQuestion2, m_iPriceBookID)
                dArea = dVal40

                pc.SetPriceModValue("Non-Standard Screen Size", dVal40)
                ' History number 87231 marks the Full Screen rule. This is the last write for the
                ' window before the loop moves on.
                AddPricingHistory("Non-Standard Screen Size", dVal40, iWinIdx, -1, -1, -1, "=", 87231, dArea, False)
            End If
        Next
    End Sub
#End Region
End Class
