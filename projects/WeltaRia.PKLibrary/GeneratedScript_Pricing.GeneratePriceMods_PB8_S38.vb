' Part of the pricing class that, for each window, decides whether an oversized-unit rule applies
' and, if one does, folds the window's "Perimeter Foot" price modifier into its "Base Price". The
' one method here walks the windows by index and takes each window's price-mod container from
' m_lUnitPriceMods using the same index it uses for the window and grille arrays, so these
' collections must line up entry for entry. Eleven alternative condition groups are tried in a
' fixed order until one passes. Every group needs the nominal size answer "Oversized" and then a
' chain of named custom conditions. Each custom condition result is cached on the window object
' through a pair of CF_ and CFNotSet_ members, so within this method a named condition is
' evaluated at most once per window and is shared by every later group that tests it. A match
' raises the base price, rounds it up and writes an entry to the pricing history.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "Legacy Vinyl and VYD"

    ' * Pricebook 0 -> 8
    ' * Series List: 38 Legacy Vinyl

#Region "Windows"

    ''' <summary>
    ''' Expects lWinInfos, lGaInfos and m_lUnitPriceMods to hold at least iWindowCount entries, and
    ''' lWsInfos at least iWindowsetCount. With an iWindowCount of 0 the loop body never runs and
    ''' nothing changes. All changes are made in place: the window objects gain cached condition
    ''' results, and the matching containers in m_lUnitPriceMods receive the new base price. Windows
    ''' are handled independently, except that oWSi is declared outside the loop.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> Private Sub GeneratePriceMods_PB8_S38(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        '======================================================================================
        'Pricing descriptions for iSeriesID: 38, Legacy Vinyl
        '======================================================================================

        Dim dOrigPerimeterFoot As Single
        ' dNewFramePerimFoot starts as the perimeter-foot amount and ends as the new base price.
        ' dOrigPerimeterFoot keeps the amount before the base price is added, so the history entry
        ' can show what was added.
        Dim dNewFramePerimFoot As Single
        Dim lGrillApp As GrilleAppInfo_PB8
        ' Carries the result of the current group. It is True only while every check in that group
        ' has passed, and after the last group it decides whether the base price is changed.
        Dim bMatchFound As Boolean
        Dim oPMC As NonCS_Pricing.PriceModContainer
        Dim oWin As WindowInfo_PB8
        ' Set only when a window set containing the current window is found. Because it is
        ' initialised once, before the window loop, it is not cleared between windows.
        Dim oWSi As WindowSetInfo_PB8 = Nothing
        Dim iWsi, iWini As Integer

        ' Each pass handles one window. The index iWini ties together the container, the window
        ' info, the grille info and the history entry written at the end.
        For iWini = 0 To iWindowCount - 1

            ' The container is fetched by position, so it belongs to the window at the same index
            ' in lWinInfos. It supplies the price-mod values read and written at the end, and it
            ' is also passed into every custom condition.
            oPMC = m_lUnitPriceMods.Item(iWini)

            'set convenient local vars             
            oWin = lWinInfos(iWini)
            ' The grille info is picked up by the same index as the window, so lGaInfos must be
            ' ordered like lWinInfos.
            lGrillApp = lGaInfos(iWini)

            'Check if this Wndow is in a WindowSet
            For iWsi = 0 To iWindowsetCount - 1
                ' Linear scan of the window sets. The first set whose Windows collection contains
                ' this window's object wins, and Exit For stops the search there.
                If lWsInfos(iWsi).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWSi = lWsInfos(iWsi)
                    Exit For
                End If
            Next

            ' First group. Each later step runs only while bMatchFound is still True, so a failed
            ' check skips the rest of the group and leaves any untested conditions unevaluated and
            ' uncached.
            bMatchFound = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
            If bMatchFound Then
                ' Cache pattern used for every custom condition. A True CFNotSet_ member means the
                ' value has not been computed yet. CustomCondition is then called by name, with a
                ' parameter that wraps this window's container and the price book ID. The result
                ' is stored in the CF_ member and the flag is cleared, so later groups reuse the
                ' stored value instead of calling again.
                If oWin.CFNotSet_IsCasementAwningPicture Then
                    oWin.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsCasementAwningPicture = False
                End If
                ' This group requires the casement/awning picture condition to be True.
                bMatchFound = oWin.CF_IsCasementAwningPicture
            End If
            If bMatchFound Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                ' The loose-glass condition is negated: a loose-glass unit fails this group and
                ' every other group, since all eleven require it to be False.
                bMatchFound = Not oWin.CF_IsLooseGlass
            End If
            If bMatchFound Then
                If oWin.CFNotSet_IsRectangle Then
                    oWin.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsRectangle = False
                End If
                ' Only rectangular units pass. Groups 1 through 10 test this, but group 11 does
                ' not.
                bMatchFound = oWin.CF_IsRectangle
            End If
            If bMatchFound Then
                If oWin.CFNotSet_IsVinyl Then
                    oWin.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWin.CFNotSet_IsVinyl = False
                End If
                ' The vinyl test appears in groups 1 through 8 only. The series-32 groups further
                ' down skip it.
                bMatchFound = oWin.CF_IsVinyl
            End If
            If bMatchFound Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                ' Also negated: a True KVWPocketReplacement result fails the group. Every group
                ' ends with this check.
                bMatchFound = Not oWin.CF_KVWPocketReplacement
            End If

            ' The second group runs only if the first failed. bMatchFound is recomputed from the
            ' size answer, so a partial pass in group 1 does not carry over. Example: a unit for
            ' which IsCasementAwningPicture is False fails group 1 at that step, before
            ' IsLooseGlass is evaluated. Here IsCasementAwningTransom is tested instead, and if it
            ' is True, IsLooseGlass is computed and cached for the first time.
            If Not bMatchFound Then
                bMatchFound = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bMatchFound Then
                    If oWin.CFNotSet_IsCasementAwningTransom Then
                        oWin.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bMatchFound = oWin.CF_IsCasementAwningTransom
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not oWin.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsRectangle Then
                        oWin.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsRectangle = False
                    End If
                    bMatchFound = oWin.CF_IsRectangle
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bMatchFound = oWin.CF_IsVinyl
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatchFound = Not oWin.CF_KVWPocketReplacement
                End If
            End If

            ' Third group, for units where the double-hung studio condition holds. The other
            ' checks match the first two groups.
            If Not bMatchFound Then
                bMatchFound = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bMatchFound Then
                    If oWin.CFNotSet_IsDoubleHungStudio Then
                        oWin.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bMatchFound = oWin.CF_IsDoubleHungStudio
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not oWin.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsRectangle Then
                        oWin.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsRectangle = False
                    End If
                    bMatchFound = oWin.CF_IsRectangle
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bMatchFound = oWin.CF_IsVinyl
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatchFound = Not oWin.CF_KVWPocketReplacement
                End If
            End If

            ' Fourth group, for the single-hung studio condition. The same checks are ANDed in a
            ' different order.
            If Not bMatchFound Then
                bMatchFound = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bMatchFound Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not oWin.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsRectangle Then
                        oWin.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsRectangle = False
                    End If
                    bMatchFound = oWin.CF_IsRectangle
                End If
                ' The type condition comes after the rectangle test here. The combined result is
                ' the same, but a non-rectangular unit never has IsSingleHungStudio evaluated.
                If bMatchFound Then
                    If oWin.CFNotSet_IsSingleHungStudio Then
                        oWin.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungStudio = False
                    End If
                    bMatchFound = oWin.CF_IsSingleHungStudio
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bMatchFound = oWin.CF_IsVinyl
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatchFound = Not oWin.CF_KVWPocketReplacement
                End If
            End If

            ' Fifth group, keyed on the double-hung transom condition.
            If Not bMatchFound Then
                bMatchFound = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bMatchFound Then
                    If oWin.CFNotSet_IsDoubleHungTransom Then
                        oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bMatchFound = oWin.CF_IsDoubleHungTransom
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not oWin.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsRectangle Then
                        oWin.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsRectangle = False
                    End If
                    bMatchFound = oWin.CF_IsRectangle
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bMatchFound = oWin.CF_IsVinyl
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatchFound = Not oWin.CF_KVWPocketReplacement
                End If
            End If

            ' Sixth group, keyed on the single-hung transom condition, with the type test again
            ' placed after the rectangle test.
            If Not bMatchFound Then
                bMatchFound = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bMatchFound Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not oWin.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsRectangle Then
                        oWin.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsRectangle = False
                    End If
                    bMatchFound = oWin.CF_IsRectangle
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsSingleHungTransom Then
                        oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bMatchFound = oWin.CF_IsSingleHungTransom
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bMatchFound = oWin.CF_IsVinyl
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatchFound = Not oWin.CF_KVWPocketReplacement
                End If
            End If

            ' Seventh group, keyed on the swinging-door transom condition.
            If Not bMatchFound Then
                bMatchFound = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bMatchFound Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not oWin.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsRectangle Then
                        oWin.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsRectangle = False
                    End If
                    bMatchFound = oWin.CF_IsRectangle
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsSwingingDoorTransom Then
                        oWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bMatchFound = oWin.CF_IsSwingingDoorTransom
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bMatchFound = oWin.CF_IsVinyl
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatchFound = Not oWin.CF_KVWPocketReplacement
                End If
            End If

            ' Eighth group. It opens with an exclusion: a unit whose Is4500 condition is True
            ' fails before any other custom condition is evaluated.
            If Not bMatchFound Then
                bMatchFound = (oWin.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bMatchFound Then
                    If oWin.CFNotSet_Is4500 Then
                        oWin.CF_Is4500 = CustomCondition("Is4500", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_Is4500 = False
                    End If
                    bMatchFound = Not oWin.CF_Is4500
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not oWin.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsRectangle Then
                        oWin.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsRectangle = False
                    End If
                    bMatchFound = oWin.CF_IsRectangle
                End If
                If bMatchFound Then
                    ' Only in this group is the sliding-door transom condition required to be
                    ' True.
                    If oWin.CFNotSet_IsSlidingDoorTransom Then
                        oWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bMatchFound = oWin.CF_IsSlidingDoorTransom
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bMatchFound = oWin.CF_IsVinyl
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatchFound = Not oWin.CF_KVWPocketReplacement
                End If
            End If

            ' Ninth group. Its gate uses plain window data instead of a custom condition: series
            ' ID 32, a hinging answer of "S", and the hinging question visible. CBool over If(...,
            ' 1, 0) turns the condition back into a Boolean of the same value.
            If Not bMatchFound Then
                bMatchFound = CBool(If(oWin.iSeriesID = 32 _
                                       AndAlso _
                                       oWin.QV20_Unit_HingingAnswer = "S" _
                                       AndAlso _
                                       IsVisible(oWin.Q20_Unit_Hinging), _
                                       1, _
                                       0))
                ' Adds the oversized size test to the gate. Both parts must hold before the awning
                ' condition is evaluated.
                bMatchFound = CBool(If(bMatchFound _
                                       AndAlso _
                                       oWin.QV17_Unit_NominalSizeAnswer = "Oversized", _
                                       1, _
                                       0))
                ' Groups 9 and 10 apply no vinyl test. They check awning or casement, loose glass,
                ' rectangle and pocket replacement only.
                If bMatchFound Then
                    If oWin.CFNotSet_IsAwning Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    bMatchFound = oWin.CF_IsAwning
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not oWin.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsRectangle Then
                        oWin.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsRectangle = False
                    End If
                    bMatchFound = oWin.CF_IsRectangle
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatchFound = Not oWin.CF_KVWPocketReplacement
                End If
            End If

            ' Tenth group. It has the same series 32, hinging "S" and oversized gate as the ninth,
            ' but requires the casement condition instead of awning.
            If Not bMatchFound Then
                bMatchFound = CBool(If(oWin.iSeriesID = 32 _
                                       AndAlso _
                                       oWin.QV20_Unit_HingingAnswer = "S" _
                                       AndAlso _
                                       IsVisible(oWin.Q20_Unit_Hinging), _
                                       1, _
                                       0))
                bMatchFound = CBool(If(bMatchFound _
                                       AndAlso _
                                       oWin.QV17_Unit_NominalSizeAnswer = "Oversized", _
                                       1, _
                                       0))
                If bMatchFound Then
                    If oWin.CFNotSet_IsCasement Then
                        oWin.CF_IsCasement = CustomCondition("IsCasement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsCasement = False
                    End If
                    bMatchFound = oWin.CF_IsCasement
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not oWin.CF_IsLooseGlass
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsRectangle Then
                        oWin.CF_IsRectangle = CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsRectangle = False
                    End If
                    bMatchFound = oWin.CF_IsRectangle
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatchFound = Not oWin.CF_KVWPocketReplacement
                End If
            End If

            ' Eleventh group. It needs a roomside product type, series ID 32, and a frame width
            ' strictly greater than 36.0 with its field visible. A width of 36.5 passes, while
            ' exactly 36.0 fails.
            If Not bMatchFound Then
                bMatchFound = CBool(If(oWin.iPType = WeltaRia.ProductTypes.ptRoomside _
                                       AndAlso _
                                       oWin.iSeriesID = 32 _
                                       AndAlso _
                                       oWin.DV19_FrameWidthValue > 36.0F _
                                       AndAlso _
                                       IsVisible(oWin.D19_FrameWidthFree), _
                                       1, _
                                       0))
                ' Narrows the gate to the "S" hinging answer with the hinging question visible, as
                ' in groups 9 and 10.
                bMatchFound = CBool(If(bMatchFound _
                                       AndAlso _
                                       oWin.QV20_Unit_HingingAnswer = "S" _
                                       AndAlso _
                                       IsVisible(oWin.Q20_Unit_Hinging), _
                                       1, _
                                       0))
                ' Applies the oversized requirement last, after the product-type, width and
                ' hinging tests.
                bMatchFound = CBool(If(bMatchFound _
                                       AndAlso _
                                       oWin.QV17_Unit_NominalSizeAnswer = "Oversized", _
                                       1, _
                                       0))
                ' Requires the casement bay condition. This group applies neither the rectangle
                ' nor the vinyl test.
                If bMatchFound Then
                    If oWin.CFNotSet_IsCasementBay Then
                        oWin.CF_IsCasementBay = CustomCondition("IsCasementBay", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsCasementBay = False
                    End If
                    bMatchFound = oWin.CF_IsCasementBay
                End If
                If bMatchFound Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bMatchFound = Not oWin.CF_IsLooseGlass
                End If
                ' The pocket-replacement exclusion closes this group as well, so a True result
                ' still blocks the price change.
                If bMatchFound Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bMatchFound = Not oWin.CF_KVWPocketReplacement
                End If
            End If

            'Add the perimeter foot price to the base price
            If bMatchFound Then
                ' Reached when any one group matched. The adjustment is the same whichever group
                ' passed, and it is applied once per window.
                dNewFramePerimFoot = oPMC.GetPriceModValue("Perimeter Foot")
                dOrigPerimeterFoot = dNewFramePerimFoot

                ' The base price is added to the perimeter-foot amount. For example, a perimeter
                ' value of 14.2 and a base price of 250.0 give 264.2, which is then passed to
                ' Round.
                dNewFramePerimFoot += oPMC.GetPriceModValue("Base Price")
                ' Rounded with a 1.0 step in the always-up direction before it is stored.
                dNewFramePerimFoot = Round(dNewFramePerimFoot, 1.0F, RoundingDirections.rAlwaysUp)

                ' Overwrites the container's base price, so later reads of "Base Price" from this
                ' container see the adjusted value.
                oPMC.SetPriceModValue("Base Price", dNewFramePerimFoot)
                ' Logs the change against this window's index, with the new base price, the "+"
                ' operator, the code 87994 and the perimeter-foot amount that was added, kept from
                ' before the base price was summed in.
                AddPricingHistory("Base Price", dNewFramePerimFoot, iWini, -1, -1, -1, "+", 87994, dOrigPerimeterFoot, False)

            End If

        Next iWini

    End Sub
#End Region 'Windows

#End Region 'Legacy Vinyl and VYD

End Class
