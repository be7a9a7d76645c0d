' Prices windows by walking them by index, reading m_lUnitPriceMods, lWinInfos and lGaInfos as
' parallel lists that share that index. For each window a chain of rule branches is tried in
' order. Each branch runs only while the result so far is False, so the first branch that passes
' ends the search and the overall result is the OR of all branches. A branch mixes plain field
' tests with named CustomCondition checks, whose answers are cached on the WindowInfo_PB8 through
' paired CF_ and CFNotSet_ fields, so each check runs at most once per window. A passing window
' gets one DimensionalLookup, and the value is written both to its price mod container and to the
' pricing history.
Imports System
Imports System.Reflection.Emit
Imports WeltaRia.Data
Imports WeltaRia
Imports System.Math
Imports ZALDETIA.Ixvenex.PK.Interface
Imports DataHandlerConstants = ZALDETIA.Ixvenex.PK.Interface.DataHandlerConstants
Imports ReturnCodes = ZALDETIA.Ixvenex.PK.Interface.ReturnCodes
Imports ReturnType = ZALDETIA.Ixvenex.PK.Interface.ReturnType
Imports GPType = ZALDETIA.Ixvenex.PK.Interface.GPType

Partial Public Class GeneratedScript_Pricing
Inherits NonCS_Pricing

    ''' <summary>
    ''' Prices windows of shape 18 in series 37. Each window that passes any one of ten condition
    ''' branches gets its base price from the IxvenexTransomHalfCircleBasePrices NI-EP table, and the
    ''' price is also logged to the pricing history. Windows that match no branch are left
    ''' untouched: no price mod is set and no history line is added.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S29(ByVal iWindowCount As Integer, _
                                          ByVal iMullCount As Integer, _
                                          ByVal iWindowsetCount As Integer, _
                                          ByVal oWrap As WeltaRia.AVSAWrapping, _
                                          ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB8, _
                                          ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB8, _
                                          ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB8, _
                                          ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB8, _
                                          ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB8, _
                                          ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB8, _
                                          ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB8, _
                                          ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB8)

        Dim iWindowSetLoop As Integer
        Dim iWindowLoop As Integer
        Dim oWinSetInfo As GeneratedScript_Pricing.WindowSetInfo_PB8 = Nothing
        Dim oWindowInfo As GeneratedScript_Pricing.WindowInfo_PB8
        Dim oGrilleAppInfo As GeneratedScript_Pricing.GrilleAppInfo_PB8
        ' Holds the pass or fail of the branch being evaluated. Between branches it tells whether
        ' an earlier branch already matched, and its value after the last branch alone decides
        ' whether the window is priced.
        Dim bCustomConditionResult As Boolean
        Dim oContainer As WeltaRia.PKLibrary.NonCS_Pricing.PriceModContainer
        ' Both hold the looked-up price as a Single. They are passed together to the history call
        ' and stay equal, because nothing alters the value between the lookup and that call.
        Dim dPreviousValue As Single
        Dim dReturnValue As Single

        ' Runs once per window index from 0 to iWindowCount - 1. A count of zero prices nothing,
        ' and the count must not exceed the length of m_lUnitPriceMods, lWinInfos or lGaInfos, or
        ' the indexing below throws.
        For iWindowLoop = 0 To iWindowCount - 1
            ' The container at the same index belongs to this window. It is passed to every
            ' CustomCondition call below and receives the Base Price mod if a branch passes.
            oContainer = m_lUnitPriceMods.Item(iWindowLoop)
            ' lWinInfos and lGaInfos are read with the same index as the containers, so all three
            ' must list the windows in the same order.
            oWindowInfo = lWinInfos(iWindowLoop)
            oGrilleAppInfo = lGaInfos(iWindowLoop)
            ' Scans for the first window set whose Windows collection contains this window's
            ' oWindow. Exit For stops at that first match, so a window listed in several sets
            ' takes the earliest one.
            For iWindowSetLoop = 0 To iWindowsetCount - 1
                If (lWsInfos(iWindowSetLoop).windowSet.Windows.Contains(oWindowInfo.oWindow)) Then
                    oWinSetInfo = lWsInfos(iWindowSetLoop)
                    Exit For
                End If
            Next iWindowSetLoop


            ' Branch 1 gate: shape 18, series 37, a performance answer that is none of the four
            ' excluded strings, and the Q26 question visible. Because VB string <> treats Nothing
            ' like an empty string, a window with no answer passes the exclusion tests. Branches 2
            ' to 5 repeat the same four exclusions in other orders, but joined with AndAlso they
            ' form the same test each time.
            bCustomConditionResult = (oWindowInfo.iShape = 18 AndAlso _
                        oWindowInfo.iSeriesID = 37 AndAlso _
                        oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso _
                        IsVisible(oWindowInfo.Q26_Performance_Performance))
            ' Each later statement ANDs in one more exclusion. Once the result is False, AndAlso
            ' skips both the string compare and the IsVisible call.
            bCustomConditionResult = (bCustomConditionResult AndAlso _
                        oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso _
                        IsVisible(oWindowInfo.Q26_Performance_Performance))
            bCustomConditionResult = (bCustomConditionResult AndAlso _
                        oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso _
                        IsVisible(oWindowInfo.Q26_Performance_Performance))
            bCustomConditionResult = (bCustomConditionResult AndAlso _
                        oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso _
                        IsVisible(oWindowInfo.Q26_Performance_Performance))
            ' Custom checks run only if the field tests passed, so a window of another shape or
            ' series never triggers a CustomCondition call in this branch.
            If (bCustomConditionResult) Then
                ' Cache pattern used throughout: a True CFNotSet_ flag means the CF_ value is not
                ' yet computed. The first branch that reaches a check calls CustomCondition with
                ' the window's container and m_iPriceBookID, stores the answer and clears the
                ' flag, and later branches reuse the stored value. Example: if branch 1 finds
                ' IsCasementAwningTransom False, branch 6 reads that cached False without a second
                ' call.
                If (oWindowInfo.CFNotSet_IsCasementAwningTransom) Then
                    oWindowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                ' Branch 1 requires IsCasementAwningTransom, then not IsLooseGlass, then
                ' IsStandardRoundTop. A False at any step skips the remaining checks, which is why
                ' some custom conditions may stay uncomputed.
                bCustomConditionResult = oWindowInfo.CF_IsCasementAwningTransom
            End If
            ' Reached only if IsCasementAwningTransom was True; otherwise IsLooseGlass is not
            ' computed in this branch.
            If (bCustomConditionResult) Then
                If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' IsLooseGlass is the one check every branch uses inverted, so a loose-glass
                ' window fails every branch and is never priced here.
                bCustomConditionResult = Not oWindowInfo.CF_IsLooseGlass
            End If
            ' Round top is the last test in branch 1. A True here makes the result True, and every
            ' later branch is skipped through its Not bCustomConditionResult guard.
            If (bCustomConditionResult) Then
                If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                    oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCustomConditionResult = oWindowInfo.CF_IsStandardRoundTop
            End If


            ' Branch 2 runs only when branch 1 failed. It repeats branch 1's field and performance
            ' tests in a different order, then requires not IsLooseGlass, IsStandardRoundTop and
            ' IsSwingingDoorTransom.
            If (Not bCustomConditionResult) Then
                bCustomConditionResult = (oWindowInfo.iShape = 18 AndAlso _
                            oWindowInfo.iSeriesID = 37 AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    ' A window that failed branch 1 because of loose glass fails here at once,
                    ' reading the cached True instead of making a new call.
                    bCustomConditionResult = Not oWindowInfo.CF_IsLooseGlass
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsStandardRoundTop
                End If
                ' IsSwingingDoorTransom is checked last here, so it is computed only for windows
                ' that already passed the loose-glass and round-top checks.
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsSwingingDoorTransom) Then
                        oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsSwingingDoorTransom
                End If
            End If


            ' Branch 3 uses the same gate, then not IsLooseGlass, IsSlidingDoorTransom and
            ' IsStandardRoundTop. If branch 2 already computed IsLooseGlass and
            ' IsStandardRoundTop, only IsSlidingDoorTransom can cause a new CustomCondition call
            ' here.
            If (Not bCustomConditionResult) Then
                bCustomConditionResult = (oWindowInfo.iShape = 18 AndAlso _
                            oWindowInfo.iSeriesID = 37 AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCustomConditionResult = Not oWindowInfo.CF_IsLooseGlass
                End If
                ' In branches 2 to 4 and 7 to 9 the loose-glass test comes before the transom
                ' test, so a loose-glass window stops before its transom condition is ever
                ' computed.
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsSlidingDoorTransom) Then
                        oWindowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsSlidingDoorTransom
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If


            ' Branch 4 uses the same gate, then not IsLooseGlass, IsSingleHungTransom and
            ' IsStandardRoundTop.
            If (Not bCustomConditionResult) Then
                bCustomConditionResult = (oWindowInfo.iShape = 18 AndAlso _
                            oWindowInfo.iSeriesID = 37 AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCustomConditionResult = Not oWindowInfo.CF_IsLooseGlass
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsSingleHungTransom) Then
                        oWindowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsSingleHungTransom
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If


            ' Branch 5 uses the same gate, but its transom check, IsDoubleHungTransom, comes
            ' first, ahead of the loose-glass and round-top checks.
            If (Not bCustomConditionResult) Then
                bCustomConditionResult = (oWindowInfo.iShape = 18 AndAlso _
                            oWindowInfo.iSeriesID = 37 AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "Impact Missile D - Zone 4 - Not Rated" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone - Not Rated" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                bCustomConditionResult = (bCustomConditionResult AndAlso _
                            oWindowInfo.QV26_Performance_PerformanceAnswer <> "High Velocity Hurricane Zone" AndAlso _
                            IsVisible(oWindowInfo.Q26_Performance_Performance))
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsDoubleHungTransom) Then
                        oWindowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsDoubleHungTransom
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCustomConditionResult = Not oWindowInfo.CF_IsLooseGlass
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If


            ' Branches 6 to 10 mirror branches 1 to 5 in their transom checks, but add a required
            ' IsLooseFrame and test only shape and series, with no performance answer or Q26
            ' visibility test. Example: a shape 18, series 37 window answered "High Velocity
            ' Hurricane Zone" fails branches 1 to 5 at the gate without any custom calls, yet can
            ' still be priced here if it is a loose frame and passes the other checks.
            If (Not bCustomConditionResult) Then
                bCustomConditionResult = (oWindowInfo.iShape = 18 AndAlso _
                            oWindowInfo.iSeriesID = 37)
                If (bCustomConditionResult) Then
                    ' Branch 6 reads IsCasementAwningTransom first. If branch 1 reached this
                    ' check, the cached value is used and no new call is made.
                    If (oWindowInfo.CFNotSet_IsCasementAwningTransom) Then
                        oWindowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsCasementAwningTransom
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    ' IsLooseFrame must be True in every branch from 6 on. A window that is not a
                    ' loose frame fails all of them once this value is cached.
                    bCustomConditionResult = oWindowInfo.CF_IsLooseFrame
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCustomConditionResult = Not oWindowInfo.CF_IsLooseGlass
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If


            ' Branch 7 is the loose-frame form of branch 2: IsLooseFrame, not IsLooseGlass,
            ' IsStandardRoundTop, then IsSwingingDoorTransom. Worked case: IsCasementAwningTransom
            ' False ends branch 6 after one step. Here IsLooseFrame True, IsLooseGlass False,
            ' IsStandardRoundTop True and IsSwingingDoorTransom True leave the result True, so
            ' branches 8 to 10 are skipped and the window is priced.
            If (Not bCustomConditionResult) Then
                bCustomConditionResult = (oWindowInfo.iShape = 18 AndAlso _
                            oWindowInfo.iSeriesID = 37)
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsLooseFrame
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCustomConditionResult = Not oWindowInfo.CF_IsLooseGlass
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsStandardRoundTop
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsSwingingDoorTransom) Then
                        oWindowInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsSwingingDoorTransom
                End If
            End If


            ' Branch 8 is the loose-frame form of branch 3, checking IsSlidingDoorTransom before
            ' IsStandardRoundTop.
            If (Not bCustomConditionResult) Then
                bCustomConditionResult = (oWindowInfo.iShape = 18 AndAlso _
                            oWindowInfo.iSeriesID = 37)
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsLooseFrame
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCustomConditionResult = Not oWindowInfo.CF_IsLooseGlass
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsSlidingDoorTransom) Then
                        oWindowInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsSlidingDoorTransom
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If


            ' Branch 9 is the loose-frame form of branch 4, with IsSingleHungTransom checked
            ' before IsStandardRoundTop.
            If (Not bCustomConditionResult) Then
                bCustomConditionResult = (oWindowInfo.iShape = 18 AndAlso _
                            oWindowInfo.iSeriesID = 37)
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsLooseFrame
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCustomConditionResult = Not oWindowInfo.CF_IsLooseGlass
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsSingleHungTransom) Then
                        oWindowInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsSingleHungTransom
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If


            ' Branch 10 is the loose-frame form of branch 5, checking IsDoubleHungTransom first.
            ' If it also fails, the result stays False and the window gets no price mod, though
            ' any CF_ values computed along the way remain stored on the window info.
            If (Not bCustomConditionResult) Then
                bCustomConditionResult = (oWindowInfo.iShape = 18 AndAlso _
                            oWindowInfo.iSeriesID = 37)
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsDoubleHungTransom) Then
                        oWindowInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsDoubleHungTransom
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseFrame) Then
                        oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsLooseFrame
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsLooseGlass) Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCustomConditionResult = Not oWindowInfo.CF_IsLooseGlass
                End If
                If (bCustomConditionResult) Then
                    If (oWindowInfo.CFNotSet_IsStandardRoundTop) Then
                        oWindowInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oContainer, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsStandardRoundTop = False
                    End If
                    bCustomConditionResult = oWindowInfo.CF_IsStandardRoundTop
                End If
            End If


            ' True here only if some branch passed. Every branch leads to the same lookup, so
            ' branch order changes which custom conditions get computed but not the price.
            If (bCustomConditionResult) Then
                ' Looks up the value for the window's containing unit in the BasePrices dimension
                ' set of the named table, passing RoundFirst.ToInteger and 0 as the remaining
                ' arguments. The same table serves every branch.
                dPreviousValue = DimensionalLookup(oContainer.ContainingUnit, Nothing, DimensionSets.BasePrices, False, RoundFirst.ToInteger, "IxvenexTransomHalfCircleBasePrices NI-EP", 0)
                dReturnValue = dPreviousValue
                ' Writes the looked-up value into the window's Base Price mod. Nothing later in
                ' this method changes it.
                oContainer.SetPriceModValue("Base Price", dPreviousValue)
                ' Logs the same value under "Base Price" with the "=" operation against this
                ' window index, passing -1 in the three slots after the index. It runs after the
                ' mod is set, so the mod and the history line carry the same number.
                AddPricingHistory("Base Price", dPreviousValue, iWindowLoop, -1, CType(-1, SubUnitTypes), -1, "=", 87967, dReturnValue, False)
            End If
        Next iWindowLoop
    End Sub
End Class
