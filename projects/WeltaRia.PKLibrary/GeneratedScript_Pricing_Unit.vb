' Sets a "Base Price" price modification for each window of a unit, but only for windows that pass
' one of ten ordered condition groups. For every window index, the method takes the matching
' price-mod container and window info, looks for the first window set that holds the window, and
' then tries the groups in turn until one passes. Each group combines fixed tests on the window
' info (shape, series, performance answer and visibility) with named custom conditions. Custom
' condition results are cached on the window info through paired CF_ and CFNotSet_ fields, so
' within this method each custom check runs at most once per window. When a group passes, a
' dimensional lookup against the named factor table gives the amount, which is written to the
' container and recorded in the pricing history; a window that passes no group is left unchanged.
Imports WeltaRia.DD
Imports WeltaRia.Data
Imports System.Data.OleDb

Imports WeltaRia.Enumerations

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "C:\_snd\PK\PK35\gen_Pricing_Unit_f9_Script.vb"
    ''' <summary>
    ''' Indexes m_lUnitPriceMods, lWinInfos and lGaInfos by the same window index, so iWindowCount
    ''' must not exceed the length of any of them; iWindowsetCount likewise bounds the scan of
    ''' lWsInfos. With iWindowCount of zero the outer loop body never runs and no price mod or
    ''' history entry is written. The only observable results are SetPriceModValue calls on the
    ''' per-window containers, AddPricingHistory entries, and the CF_/CFNotSet_ fields that are
    ''' filled in on the window info objects.
    ''' </summary>
    <JitInPKCaching()>
    Private Sub GeneratePriceMods_PB8_S22(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Receives the lookup result, so the amount is held at Single precision before it is
        ' stored and logged; _dblPrevF is given the same value just before the history call, so
        ' the previous and new amounts recorded there are equal.
        Dim _dblF As Single
        Dim _dblPrevF As Single

        ' Declare Windowset-level objects
        Dim oWinset As WindowSet
        ' Starts as Nothing and is reassigned only when a window set containing the current window
        ' is found, so for a window that no set contains it keeps the value found for an earlier
        ' window, or Nothing if that window is the first.
        Dim oWinsetInfo As WindowSetInfo_PB8 = Nothing

        ' Declare Window-level objects
        Dim l As Integer
        Dim oWindow As Window
        Dim oWinInfo As WindowInfo_PB8
        Dim oGaInfo As GrilleAppInfo_PB8

        Dim x As Integer
        Dim o As Integer
        Dim p As Integer

        ' Per-window container taken from m_lUnitPriceMods. It is wrapped, together with
        ' m_iPriceBookID, into the parameter of every custom condition, it supplies ContainingUnit
        ' to the dimensional lookup, and it is the target of the Base Price write.
        Dim oPMC As PriceModContainer

        Dim iCondCnt As Integer
        Dim bTest As Boolean
        Dim iTestType As Integer
        Dim iParentQuestionCnt As Integer
        Dim iParentFeatureCnt As Integer
        Dim iParentItmMsCnt As Integer
        Dim iFtrItmMsCnt As Integer
        Dim dblVal1 As Double
        Dim strVal1 As String
        Dim dblVal2 As Double
        Dim strVal2 As String
        Dim lAL As AttributeListXRefItem_PB8()


        Dim JoinNode As VZ.NewJoinNode
        'Cycle through all windows
        For l = 0 To iWindowCount - 1 'Do Not Jit
            ' The container, window info and grille info arrays are parallel: index l must refer
            ' to the same window in all three, or conditions would be evaluated on one window and
            ' priced on another.
            oPMC = m_lUnitPriceMods(l)
            oWinInfo = lWinInfos(l)
            oGaInfo = lGaInfos(l)

            'Cycle through all windowsets
            For x = 0 To iWindowsetCount - 1 'Do Not Jit
                ' Linear search in array order. The first set whose Windows collection contains
                ' this window's oWindow is taken, and Exit For stops the scan, so a window listed
                ' in two sets is matched to the earlier one.
                If lWsInfos(x).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWinsetInfo = lWsInfos(x)
                    Exit For
                End If
            Next
            ' --------------------------------------------
            ' Fact 134.1 Structure - General
            ' Factor Table: WindquestTransomQuarterCircleBasePrices IPD
            ' 
            bTest = (oWinInfo.iShape = 13 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))

            'Condition: Casement Awning Transom
            If bTest Then
                ' First group, entered only when the fixed test above passed. Each following block
                ' ANDs one more condition into bTest. Once a step sets bTest to False, every later
                ' If bTest block in the group is skipped, so the custom conditions after it are
                ' neither called nor cached at this point.
                With oWinInfo
                    ' Lazy cache: a True CFNotSet_ flag means the condition has not been computed
                    ' for this window yet. After CustomCondition runs, its Boolean is kept in the
                    ' CF_ field and the flag is cleared, so every later group that checks the same
                    ' condition reads the stored value instead of calling again. Because the cache
                    ' lives on the window info object, the stored results remain set after this
                    ' method returns.
                    If .CFNotSet_IsCasementAwningTransom Then
                        .CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        .CFNotSet_IsCasementAwningTransom = False
                    End If
                    bTest = .CF_IsCasementAwningTransom
                End With
            End If

            'Condition: Loose Frame
            If bTest Then
                With oWinInfo
                    If .CFNotSet_IsLooseFrame Then
                        .CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        .CFNotSet_IsLooseFrame = False
                    End If
                    ' Negated: the group continues only when IsLooseFrame came back False. The
                    ' loose-glass step below is negated in the same way, while the transom and
                    ' round-top steps require True.
                    bTest = Not .CF_IsLooseFrame
                End With
            End If

            'Condition: Loose Glass
            If bTest Then
                With oWinInfo
                    If .CFNotSet_IsLooseGlass Then
                        .CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        .CFNotSet_IsLooseGlass = False
                    End If
                    bTest = Not .CF_IsLooseGlass
                End With
            End If

            'Condition: Standard Round Top
            If bTest Then
                With oWinInfo
                    If .CFNotSet_IsStandardRoundTop Then
                        .CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        .CFNotSet_IsStandardRoundTop = False
                    End If
                    ' Last step of the first group. If it leaves bTest True, every following If
                    ' Not bTest block is skipped. The first group to pass therefore decides the
                    ' outcome, and the price is set exactly once per window.
                    bTest = .CF_IsStandardRoundTop
                End With
            End If

            'Conditions [Multiple]: Swinging Door Transom
            If Not bTest Then
                ' Each fallback group recomputes the fixed test, because a failed group leaves
                ' bTest False. Without this line the group's own If bTest steps would all be
                ' skipped. Example: a window that passes the fixed test, is not a casement awning
                ' transom, is a swinging door transom, is neither loose frame nor loose glass, and
                ' is a standard round top. It fails the first group at the casement step. Here it
                ' passes the fixed test and evaluates and caches loose frame, loose glass, round
                ' top and swinging door, all of which pass, so every later group is skipped.
                bTest = (oWinInfo.iShape = 13 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))

                'Condition: Loose Frame
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseFrame Then
                            .CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseFrame = False
                        End If
                        bTest = Not .CF_IsLooseFrame
                    End With
                End If

                'Condition: Loose Glass
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseGlass Then
                            .CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseGlass = False
                        End If
                        bTest = Not .CF_IsLooseGlass
                    End With
                End If

                'Condition: Standard Round Top
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsStandardRoundTop Then
                            .CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsStandardRoundTop = False
                        End If
                        bTest = .CF_IsStandardRoundTop
                    End With
                End If

                'Condition: Swinging Door Transom
                If bTest Then
                    ' Evaluated last in this group, so IsSwingingDoorTransom is only computed for
                    ' windows that already passed loose frame, loose glass and round top. Those
                    ' three results were cached by the time this line runs.
                    With oWinInfo
                        If .CFNotSet_IsSwingingDoorTransom Then
                            .CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsSwingingDoorTransom = False
                        End If
                        bTest = .CF_IsSwingingDoorTransom
                    End With
                End If
            End If

            'Conditions [Multiple]: Sliding Door Transom
            If Not bTest Then
                ' Same fixed test and the same loose-frame and loose-glass steps as the previous
                ' groups. For a window that got this far, those steps usually read cached values,
                ' so the new work in this group is the IsSlidingDoorTransom check.
                bTest = (oWinInfo.iShape = 13 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))

                'Condition: Loose Frame
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseFrame Then
                            .CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseFrame = False
                        End If
                        bTest = Not .CF_IsLooseFrame
                    End With
                End If

                'Condition: Loose Glass
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseGlass Then
                            .CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseGlass = False
                        End If
                        bTest = Not .CF_IsLooseGlass
                    End With
                End If

                'Condition: Sliding Door Transom
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsSlidingDoorTransom Then
                            .CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsSlidingDoorTransom = False
                        End If
                        ' A True result leaves bTest True only if the round-top step below also
                        ' passes. Any False result sends control on to the next group.
                        bTest = .CF_IsSlidingDoorTransom
                    End With
                End If

                'Condition: Standard Round Top
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsStandardRoundTop Then
                            .CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsStandardRoundTop = False
                        End If
                        bTest = .CF_IsStandardRoundTop
                    End With
                End If
            End If

            'Conditions [Multiple]: Single Hung Transom
            If Not bTest Then
                ' Single hung variant. It has the same shape as the sliding door group, with the
                ' transom step placed between loose glass and round top.
                bTest = (oWinInfo.iShape = 13 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))

                'Condition: Loose Frame
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseFrame Then
                            .CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseFrame = False
                        End If
                        bTest = Not .CF_IsLooseFrame
                    End With
                End If

                'Condition: Loose Glass
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseGlass Then
                            .CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseGlass = False
                        End If
                        bTest = Not .CF_IsLooseGlass
                    End With
                End If

                'Condition: Single Hung Transom
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsSingleHungTransom Then
                            .CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsSingleHungTransom = False
                        End If
                        bTest = .CF_IsSingleHungTransom
                    End With
                End If

                'Condition: Standard Round Top
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsStandardRoundTop Then
                            .CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsStandardRoundTop = False
                        End If
                        bTest = .CF_IsStandardRoundTop
                    End With
                End If
            End If

            'Conditions [Multiple]: Double Hung Transom
            If Not bTest Then
                ' Last group for the first performance answer text.
                bTest = (oWinInfo.iShape = 13 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))

                'Condition: Double Hung Transom
                If bTest Then
                    ' Here the transom check comes before loose frame and loose glass. Because
                    ' every step is ANDed, the order only changes which custom conditions get
                    ' evaluated and cached before a failure, not whether the group passes.
                    With oWinInfo
                        If .CFNotSet_IsDoubleHungTransom Then
                            .CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsDoubleHungTransom = False
                        End If
                        bTest = .CF_IsDoubleHungTransom
                    End With
                End If

                'Condition: Loose Frame
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseFrame Then
                            .CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseFrame = False
                        End If
                        bTest = Not .CF_IsLooseFrame
                    End With
                End If

                'Condition: Loose Glass
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseGlass Then
                            .CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseGlass = False
                        End If
                        bTest = Not .CF_IsLooseGlass
                    End With
                End If

                'Condition: Standard Round Top
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsStandardRoundTop Then
                            .CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsStandardRoundTop = False
                        End If
                        bTest = .CF_IsStandardRoundTop
                    End With
                End If
            End If

            'Conditions [Multiple]: Casement Awning Transom
            If Not bTest Then
                ' From this group on, the five transom groups repeat with the second performance
                ' answer text in the fixed test. A window whose answer equals this text fails the
                ' fixed test in all five earlier groups. Because AndAlso short-circuits, those
                ' groups call no custom condition for it, and IsVisible is not called there
                ' either. A window whose answer matches neither text fails all ten groups.
                bTest = (oWinInfo.iShape = 13 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))

                'Condition: Casement Awning Transom
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsCasementAwningTransom Then
                            .CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsCasementAwningTransom = False
                        End If
                        bTest = .CF_IsCasementAwningTransom
                    End With
                End If

                'Condition: Loose Frame
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseFrame Then
                            .CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseFrame = False
                        End If
                        bTest = Not .CF_IsLooseFrame
                    End With
                End If

                'Condition: Loose Glass
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseGlass Then
                            .CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseGlass = False
                        End If
                        bTest = Not .CF_IsLooseGlass
                    End With
                End If

                'Condition: Standard Round Top
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsStandardRoundTop Then
                            .CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsStandardRoundTop = False
                        End If
                        bTest = .CF_IsStandardRoundTop
                    End With
                End If
            End If

            'Conditions [Multiple]: Swinging Door Transom
            If Not bTest Then
                ' Same steps as the first swinging door group. Any condition already cached for
                ' this window during the earlier groups is read rather than recomputed.
                bTest = (oWinInfo.iShape = 13 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))

                'Condition: Loose Frame
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseFrame Then
                            .CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseFrame = False
                        End If
                        bTest = Not .CF_IsLooseFrame
                    End With
                End If

                'Condition: Loose Glass
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseGlass Then
                            .CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseGlass = False
                        End If
                        bTest = Not .CF_IsLooseGlass
                    End With
                End If

                'Condition: Standard Round Top
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsStandardRoundTop Then
                            .CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsStandardRoundTop = False
                        End If
                        bTest = .CF_IsStandardRoundTop
                    End With
                End If

                'Condition: Swinging Door Transom
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsSwingingDoorTransom Then
                            .CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsSwingingDoorTransom = False
                        End If
                        bTest = .CF_IsSwingingDoorTransom
                    End With
                End If
            End If

            'Conditions [Multiple]: Sliding Door Transom
            If Not bTest Then
                ' Sliding door group for the second answer text. Only the IsSlidingDoorTransom
                ' step can trigger a new custom call for a window that already reached the first
                ' sliding door group.
                bTest = (oWinInfo.iShape = 13 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))

                'Condition: Loose Frame
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseFrame Then
                            .CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseFrame = False
                        End If
                        bTest = Not .CF_IsLooseFrame
                    End With
                End If

                'Condition: Loose Glass
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseGlass Then
                            .CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseGlass = False
                        End If
                        bTest = Not .CF_IsLooseGlass
                    End With
                End If

                'Condition: Sliding Door Transom
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsSlidingDoorTransom Then
                            .CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsSlidingDoorTransom = False
                        End If
                        bTest = .CF_IsSlidingDoorTransom
                    End With
                End If

                'Condition: Standard Round Top
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsStandardRoundTop Then
                            .CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsStandardRoundTop = False
                        End If
                        bTest = .CF_IsStandardRoundTop
                    End With
                End If
            End If

            'Conditions [Multiple]: Single Hung Transom
            If Not bTest Then
                ' Single hung group for the second answer text; its step order matches the first
                ' single hung group.
                bTest = (oWinInfo.iShape = 13 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))

                'Condition: Loose Frame
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseFrame Then
                            .CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseFrame = False
                        End If
                        bTest = Not .CF_IsLooseFrame
                    End With
                End If

                'Condition: Loose Glass
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseGlass Then
                            .CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseGlass = False
                        End If
                        bTest = Not .CF_IsLooseGlass
                    End With
                End If

                'Condition: Single Hung Transom
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsSingleHungTransom Then
                            .CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsSingleHungTransom = False
                        End If
                        bTest = .CF_IsSingleHungTransom
                    End With
                End If

                'Condition: Standard Round Top
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsStandardRoundTop Then
                            .CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsStandardRoundTop = False
                        End If
                        bTest = .CF_IsStandardRoundTop
                    End With
                End If
            End If

            'Conditions [Multiple]: Double Hung Transom
            If Not bTest Then
                ' Final fallback. If this group also fails, bTest is False at the pricing block
                ' and the window's container is not written.
                bTest = (oWinInfo.iShape = 13 AndAlso oWinInfo.iSeriesID = 37 AndAlso oWinInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated" AndAlso IsVisible(oWinInfo.Q26_Performance_Performance))

                'Condition: Double Hung Transom
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsDoubleHungTransom Then
                            .CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsDoubleHungTransom = False
                        End If
                        bTest = .CF_IsDoubleHungTransom
                    End With
                End If

                'Condition: Loose Frame
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseFrame Then
                            .CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseFrame = False
                        End If
                        bTest = Not .CF_IsLooseFrame
                    End With
                End If

                'Condition: Loose Glass
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsLooseGlass Then
                            .CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsLooseGlass = False
                        End If
                        bTest = Not .CF_IsLooseGlass
                    End With
                End If

                'Condition: Standard Round Top
                If bTest Then
                    With oWinInfo
                        If .CFNotSet_IsStandardRoundTop Then
                            .CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                            .CFNotSet_IsStandardRoundTop = False
                        End If
                        bTest = .CF_IsStandardRoundTop
                    End With
                End If
            End If

            ' Every group leads to this same pricing block with no group-specific inputs. The
            ' amount therefore depends only on the unit and the lookup arguments, not on which
            ' group passed.
            If bTest Then
                'Window: Dimensional Lookup
                _dblF = 0
                With oWinInfo
                    ' Looks up the factor table named in the header comment for the unit that owns
                    ' the container. It uses the Main_With_Oversized dimension set and the
                    ' Main_First rounding order. The With target is not referenced inside this
                    ' block, so the result does not depend on oWinInfo directly.
                    _dblF = DimensionalLookup(oPMC.ContainingUnit, Nothing, Data.DimensionSets.Main_With_Oversized, False, Data.RoundFirst.Main_First, "WindquestTransomQuarterCircleBasePrices IPD", 0)
                    ' Copies the new amount into the previous-value slot so the history call below
                    ' receives the same value for both.
                    _dblPrevF = _dblF
                    ' Stores the amount under the "Base Price" key of this window's container. The
                    ' history entry below uses the same key text, which lets the two be matched.
                    oPMC.SetPriceModValue("Base Price", _dblF)
                    ' Records the change for window index l with the "=" operator, passing the new
                    ' amount and the previous value set just above. The remaining arguments are
                    ' fixed for every window priced here.
                    Me.AddPricingHistory("Base Price", _dblF, l, -1, CType(-1, SubUnitTypes), -1, "=", 87960, _dblPrevF, False)
                End With
            End If
        Next
    End Sub
#End Region

End Class
