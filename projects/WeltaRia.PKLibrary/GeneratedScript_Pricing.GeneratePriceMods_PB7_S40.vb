' Adds one pricing step that visits each window unit of a quote and writes up to three price
' modifiers into that unit's price-mod container. For each unit it checks four rule sets in a
' fixed order. The first can set "Base Price" to a custom charge. The next two can set "Panel(s)"
' and "Frame" from custom interior-door values. The last can reset "Base Price" to zero. Every
' named custom condition is evaluated at most once per unit and cached on the unit's info object,
' so the many rule blocks that test the same condition reuse one answer. Each modifier written is
' also recorded through AddPricingHistory.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
    ''' <summary>
    ''' Walks unit indices 0 to iWindowCount - 1 and, for each one, reads the container at the same
    ''' index of m_lUnitPriceMods and the info objects at the same index of lWinInfos and lGaInfos.
    ''' Those arrays must therefore hold at least iWindowCount entries. A count of zero or less
    ''' skips the loop and the method returns without changes. The rule outcomes depend only on the
    ''' unit's own info object and on the answers CustomCondition and CustomValue give for its
    ''' container and m_iPriceBookID.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S40(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)
        ' Holds the value about to be written for the current rule, taken either from CustomValue
        ' or from a literal zero.
        Dim dSetPriceModDefault As Single
        ' Always copied from dSetPriceModDefault just before it is used, so the history call
        ' receives the same value in both of its value arguments.
        Dim dSetPriceMod As Single
        Dim oGAInfo_PB7 As GeneratedScript_Pricing.GrilleAppInfo_PB7
        ' Running result of the rule being evaluated. Each alternative of a rule either leaves it
        ' True, which skips every later alternative, or leaves it False, which lets the next
        ' alternative run.
        Dim bPriceConditionSucceeded As Boolean
        ' The current unit's price-mod container. It is passed to every custom condition and
        ' custom value call, and it receives the SetPriceModValue writes.
        Dim oPMC As NonCS_Pricing.PriceModContainer
        Dim oWinInfo_PB7 As GeneratedScript_Pricing.WindowInfo_PB7
        Dim oWindowSetInfo_PB7 As GeneratedScript_Pricing.WindowSetInfo_PB7 = Nothing
        Dim i As Integer = 0
        While (i <= (iWindowCount - 1))
            ' Container, unit info and grille info are all read at the same index, so their arrays
            ' must stay aligned by unit.
            oPMC = Me.m_lUnitPriceMods(i)
            oWinInfo_PB7 = lWinInfos(i)
            oGAInfo_PB7 = lGaInfos(i)
            Dim j As Integer = 0
            While (j <= (iWindowsetCount - 1))
                If lWsInfos(j).windowSet.Windows.Contains(oWinInfo_PB7.oWindow) Then
                    oWindowSetInfo_PB7 = lWsInfos(j)
                    Exit While
                End If
                j += 1
            End While
            ' Caching pattern used throughout: while a CFNotSet_ flag is True, the condition has
            ' not been asked yet. It is evaluated once and stored in the matching CF_ field, and
            ' the flag is cleared so that later checks for this unit reuse the stored answer. If a
            ' flag is cleared without its CF_ field being filled, the stale default value would be
            ' used.
            If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                oWinInfo_PB7.CFNotSet_IsLooseGlass = False
            End If
            ' First alternative of the Base Price rule. It needs not loose glass, not sliding
            ' door, not special radius, vinyl, and the KVWPocketReplacement condition. The checks
            ' are chained so that the first failing one stops the rest from calling
            ' CustomCondition.
            bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
            ' Entered only if the unit is not loose glass. Because of this chaining, IsSlidingDoor
            ' is never evaluated for a loose-glass unit.
            If bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsSlidingDoor Then
                    oWinInfo_PB7.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsSlidingDoor = False
                End If
                bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsSlidingDoor
            End If
            If bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsSpecialRadius Then
                    oWinInfo_PB7.CF_IsSpecialRadius = Me.CustomCondition("IsSpecialRadius", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsSpecialRadius = False
                End If
                bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsSpecialRadius
            End If
            If bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsVinyl Then
                    oWinInfo_PB7.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsVinyl = False
                End If
                ' Unlike the three negated checks above, this requires the IsVinyl condition to be
                ' True.
                bPriceConditionSucceeded = oWinInfo_PB7.CF_IsVinyl
            End If
            ' Example: a vinyl unit that is not loose glass, sliding door or special radius
            ' reaches this check. If KVWPocketReplacement is True, the rule succeeds and all later
            ' alternatives are skipped.
            If bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_KVWPocketReplacement Then
                    oWinInfo_PB7.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_KVWPocketReplacement = False
                End If
                bPriceConditionSucceeded = oWinInfo_PB7.CF_KVWPocketReplacement
            End If
            ' Second alternative, tried only if the first failed: the IsDoubleHungBay condition,
            ' not loose glass, and vinyl. Cached answers from the first alternative are reused
            ' here, so IsLooseGlass is not asked a second time.
            If Not bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsDoubleHungBay Then
                    oWinInfo_PB7.CF_IsDoubleHungBay = Me.CustomCondition("IsDoubleHungBay", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsDoubleHungBay = False
                End If
                ' This overwrites the False left by the first alternative, so each alternative
                ' starts from its own leading test.
                bPriceConditionSucceeded = oWinInfo_PB7.CF_IsDoubleHungBay
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsVinyl Then
                        oWinInfo_PB7.CF_IsVinyl = Me.CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsVinyl = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsVinyl
                End If
            End If
            ' From here the alternatives pair a series ID with the "Oversized" nominal-size answer
            ' before asking product-type conditions. The series and size tests are plain field
            ' comparisons, and AndAlso stops before any CustomCondition call when they fail.
            If Not bPriceConditionSucceeded Then
                ' Series 32 with "Oversized", plus IsDoubleHung and not loose glass.
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 32) AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsDoubleHung Then
                        oWinInfo_PB7.CF_IsDoubleHung = Me.CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsDoubleHung = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsDoubleHung
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
            End If
            ' Same series-32 oversized test as above, but requiring IsSingleHung. The loose-glass
            ' check comes first here, which changes only the order in which conditions are first
            ' evaluated.
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 32) AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsSingleHung Then
                        oWinInfo_PB7.CF_IsSingleHung = Me.CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsSingleHung = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsSingleHung
                End If
            End If
            ' The series-37 oversized counterparts of the two series-32 double-hung and
            ' single-hung alternatives.
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 37) AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsDoubleHung Then
                        oWinInfo_PB7.CF_IsDoubleHung = Me.CustomCondition("IsDoubleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsDoubleHung = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsDoubleHung
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
            End If
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 37) AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsSingleHung Then
                        oWinInfo_PB7.CF_IsSingleHung = Me.CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsSingleHung = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsSingleHung
                End If
            End If
            ' Series 37 oversized units whose hinging answer is anything other than "S" qualify if
            ' they are a casement and not loose glass.
            If Not bPriceConditionSucceeded Then
                ' IsVisible on the hinging question is checked only after the series and answer
                ' tests pass. A hinging answer that differs from "S" but belongs to a hidden
                ' question still fails the alternative.
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 37) AndAlso (oWinInfo_PB7.QV20_Unit_HingingAnswer <> "S") AndAlso Me.IsVisible(oWinInfo_PB7.Q20_Unit_Hinging)
                ' The size test is applied after the hinging tests and combined with AndAlso, so a
                ' False from the line above stays False.
                bPriceConditionSucceeded = bPriceConditionSucceeded AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsCasement Then
                        oWinInfo_PB7.CF_IsCasement = Me.CustomCondition("IsCasement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsCasement = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsCasement
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
            End If
            ' Identical gating to the casement alternative, but requiring IsAwning.
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 37) AndAlso (oWinInfo_PB7.QV20_Unit_HingingAnswer <> "S") AndAlso Me.IsVisible(oWinInfo_PB7.Q20_Unit_Hinging)
                bPriceConditionSucceeded = bPriceConditionSucceeded AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsAwning Then
                        oWinInfo_PB7.CF_IsAwning = Me.CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsAwning = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsAwning
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
            End If
            ' Series 37 units with a frame height strictly above 72 and the visible performance
            ' answer "Impact Missile D - Zone 4". They must also be not loose glass, rectangle and
            ' single hung, and must not meet KVWPocketReplacement. Example: a height of exactly
            ' 72.0 fails, while 72.5 passes the height test.
            If Not bPriceConditionSucceeded Then
                ' No IsVisible check is made on the frame-height field in this alternative, unlike
                ' the 29.5 alternative further down.
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 37) AndAlso (oWinInfo_PB7.DV27_FrameHeightValue > 72.0F)
                ' The performance text must match exactly. The "Not Rated" variant of this answer
                ' is handled by a separate alternative with different requirements.
                bPriceConditionSucceeded = bPriceConditionSucceeded AndAlso (oWinInfo_PB7.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4") AndAlso Me.IsVisible(oWinInfo_PB7.Q26_Performance_Performance)
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsRectangle Then
                        oWinInfo_PB7.CF_IsRectangle = Me.CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsRectangle = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsRectangle
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsSingleHung Then
                        oWinInfo_PB7.CF_IsSingleHung = Me.CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsSingleHung = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsSingleHung
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_KVWPocketReplacement Then
                        oWinInfo_PB7.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_KVWPocketReplacement = False
                    End If
                    ' Negated here, whereas the first alternative requires KVWPocketReplacement to
                    ' be True.
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_KVWPocketReplacement
                End If
            End If
            ' Series 37 oversized single sliders that are not loose glass.
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 37) AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsSingleSlider Then
                        oWinInfo_PB7.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsSingleSlider = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsSingleSlider
                End If
            End If
            ' The next three alternatives cover series 32 oversized picture, triple and double
            ' sliders that are not loose glass. The double-slider block asks for the product type
            ' before loose glass.
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 32) AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsPictureSlider Then
                        oWinInfo_PB7.CF_IsPictureSlider = Me.CustomCondition("IsPictureSlider", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsPictureSlider = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsPictureSlider
                End If
            End If
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 32) AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsTripleSlider Then
                        oWinInfo_PB7.CF_IsTripleSlider = Me.CustomCondition("IsTripleSlider", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsTripleSlider = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsTripleSlider
                End If
            End If
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 32) AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsDoubleSlider Then
                        oWinInfo_PB7.CF_IsDoubleSlider = Me.CustomCondition("IsDoubleSlider", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsDoubleSlider = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsDoubleSlider
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
            End If
            ' Series 37 units with a visible frame height strictly above 29.5 and the visible
            ' performance answer "Impact Missile D - Zone 4 - Not Rated". They also need a visible
            ' hinging answer other than "S", and must be an awning and not loose glass. Each line
            ' ANDs with the result of the line before, so the first failing line ends the
            ' alternative.
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 37) AndAlso (oWinInfo_PB7.DV27_FrameHeightValue > 29.5F) AndAlso Me.IsVisible(oWinInfo_PB7.D27_FrameHeightFree)
                bPriceConditionSucceeded = bPriceConditionSucceeded AndAlso (oWinInfo_PB7.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso Me.IsVisible(oWinInfo_PB7.Q26_Performance_Performance)
                bPriceConditionSucceeded = bPriceConditionSucceeded AndAlso (oWinInfo_PB7.QV20_Unit_HingingAnswer <> "S") AndAlso Me.IsVisible(oWinInfo_PB7.Q20_Unit_Hinging)
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsAwning Then
                        oWinInfo_PB7.CF_IsAwning = Me.CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsAwning = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsAwning
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
            End If
            ' Series 32 oversized single sliders that are not loose glass. The series-37 form of
            ' this test appears above.
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 32) AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsSingleSlider Then
                        oWinInfo_PB7.CF_IsSingleSlider = Me.CustomCondition("IsSingleSlider", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsSingleSlider = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsSingleSlider
                End If
            End If
            ' Series 37 oversized units that meet IsDoubleHungStudio and are not loose glass.
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 37) AndAlso (oWinInfo_PB7.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsDoubleHungStudio Then
                        oWinInfo_PB7.CF_IsDoubleHungStudio = Me.CustomCondition("IsDoubleHungStudio", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsDoubleHungStudio
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
            End If
            ' Same shape as the "Impact Missile D - Zone 4" alternative, with the performance
            ' answer "High Velocity Hurricane Zone".
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 37) AndAlso (oWinInfo_PB7.DV27_FrameHeightValue > 72.0F)
                bPriceConditionSucceeded = bPriceConditionSucceeded AndAlso (oWinInfo_PB7.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone") AndAlso Me.IsVisible(oWinInfo_PB7.Q26_Performance_Performance)
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsRectangle Then
                        oWinInfo_PB7.CF_IsRectangle = Me.CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsRectangle = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsRectangle
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsSingleHung Then
                        oWinInfo_PB7.CF_IsSingleHung = Me.CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsSingleHung = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsSingleHung
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_KVWPocketReplacement Then
                        oWinInfo_PB7.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_KVWPocketReplacement = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_KVWPocketReplacement
                End If
            End If
            ' Last alternative of the Base Price rule: the "High Velocity Hurricane Zone - Not
            ' Rated" answer with the same height, rectangle, single-hung and KVWPocketReplacement
            ' requirements. If it also fails, Base Price is left untouched for this unit.
            If Not bPriceConditionSucceeded Then
                bPriceConditionSucceeded = (oWinInfo_PB7.iSeriesID = 37) AndAlso (oWinInfo_PB7.DV27_FrameHeightValue > 72.0F)
                bPriceConditionSucceeded = bPriceConditionSucceeded AndAlso (oWinInfo_PB7.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso Me.IsVisible(oWinInfo_PB7.Q26_Performance_Performance)
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                        oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_IsLooseGlass
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsRectangle Then
                        oWinInfo_PB7.CF_IsRectangle = Me.CustomCondition("IsRectangle", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsRectangle = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsRectangle
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsSingleHung Then
                        oWinInfo_PB7.CF_IsSingleHung = Me.CustomCondition("IsSingleHung", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsSingleHung = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsSingleHung
                End If
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_KVWPocketReplacement Then
                        oWinInfo_PB7.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_KVWPocketReplacement = False
                    End If
                    bPriceConditionSucceeded = Not oWinInfo_PB7.CF_KVWPocketReplacement
                End If
            End If
            ' Reached with True when any one of the alternatives above succeeded. In every one of
            ' them the unit must not be loose glass, so a loose-glass unit never gets this charge.
            If bPriceConditionSucceeded Then
                ' The charge is computed by the named custom value from the unit's container and
                ' price book, not from the conditions evaluated above.
                dSetPriceModDefault = Me.CustomValue("ReturnKVWPocketReplacementChargeUI", New NonCS_Pricing.CustomPricingValueParam(oPMC, Me.m_iPriceBookID))
                dSetPriceMod = dSetPriceModDefault
                ' Writes the charge into the unit's "Base Price" modifier. The zero-reset rule at
                ' the end of this loop may write "Base Price" again for the same unit.
                oPMC.SetPriceModValue("Base Price", dSetPriceModDefault)
                ' The unit index is passed as a Single, and each of the four rules in this method
                ' passes its own fixed number in the same argument position.
                Me.AddPricingHistory("Base Price", dSetPriceModDefault, CSng(i), -1!, -1, CSng(-1), "=", 85444, dSetPriceMod, False)
            End If
            ' Panel rule: InteriorDoor and CompleteUnit, or else InteriorDoor and LooseSash. In
            ' effect this is InteriorDoor AND (CompleteUnit OR LooseSash).
            If oWinInfo_PB7.CFNotSet_IsCompleteUnit Then
                oWinInfo_PB7.CF_IsCompleteUnit = Me.CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                oWinInfo_PB7.CFNotSet_IsCompleteUnit = False
            End If
            ' bPriceConditionSucceeded is reassigned directly here, so the outcome of the Base
            ' Price rule does not carry into this rule.
            bPriceConditionSucceeded = oWinInfo_PB7.CF_IsCompleteUnit
            If bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsInteriorDoor Then
                    oWinInfo_PB7.CF_IsInteriorDoor = Me.CustomCondition("IsInteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsInteriorDoor = False
                End If
                bPriceConditionSucceeded = oWinInfo_PB7.CF_IsInteriorDoor
            End If
            ' Also entered when CompleteUnit is True but InteriorDoor is False. IsInteriorDoor is
            ' then read from the cache and fails again without another CustomCondition call.
            ' Example: CompleteUnit False, InteriorDoor True, LooseSash True leads to the panel
            ' charge.
            If Not bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsInteriorDoor Then
                    oWinInfo_PB7.CF_IsInteriorDoor = Me.CustomCondition("IsInteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsInteriorDoor = False
                End If
                bPriceConditionSucceeded = oWinInfo_PB7.CF_IsInteriorDoor
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseSash Then
                        oWinInfo_PB7.CF_IsLooseSash = Me.CustomCondition("IsLooseSash", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseSash = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsLooseSash
                End If
            End If
            ' Sets "Panel(s)" from the interior-door panel custom value.
            If bPriceConditionSucceeded Then
                dSetPriceModDefault = Me.CustomValue("GetInteriorDoorPanel", New NonCS_Pricing.CustomPricingValueParam(oPMC, Me.m_iPriceBookID))
                dSetPriceMod = dSetPriceModDefault
                oPMC.SetPriceModValue("Panel(s)", dSetPriceModDefault)
                Me.AddPricingHistory("Panel(s)", dSetPriceModDefault, CSng(i), -1!, -1, CSng(-1), "=", 85445, dSetPriceMod, False)
            End If
            ' Frame rule with the same structure: InteriorDoor AND (CompleteUnit OR LooseFrame).
            ' CompleteUnit and InteriorDoor were already cached by the panel rule, so this block
            ' and the next cost no new CustomCondition calls.
            If oWinInfo_PB7.CFNotSet_IsCompleteUnit Then
                oWinInfo_PB7.CF_IsCompleteUnit = Me.CustomCondition("IsCompleteUnit", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                oWinInfo_PB7.CFNotSet_IsCompleteUnit = False
            End If
            bPriceConditionSucceeded = oWinInfo_PB7.CF_IsCompleteUnit
            If bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsInteriorDoor Then
                    oWinInfo_PB7.CF_IsInteriorDoor = Me.CustomCondition("IsInteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsInteriorDoor = False
                End If
                bPriceConditionSucceeded = oWinInfo_PB7.CF_IsInteriorDoor
            End If
            ' For a unit that is an interior door but not a complete unit, only IsLooseFrame is
            ' newly evaluated here.
            If Not bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsInteriorDoor Then
                    oWinInfo_PB7.CF_IsInteriorDoor = Me.CustomCondition("IsInteriorDoor", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsInteriorDoor = False
                End If
                bPriceConditionSucceeded = oWinInfo_PB7.CF_IsInteriorDoor
                If bPriceConditionSucceeded Then
                    If oWinInfo_PB7.CFNotSet_IsLooseFrame Then
                        oWinInfo_PB7.CF_IsLooseFrame = Me.CustomCondition("IsLooseFrame", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        oWinInfo_PB7.CFNotSet_IsLooseFrame = False
                    End If
                    bPriceConditionSucceeded = oWinInfo_PB7.CF_IsLooseFrame
                End If
            End If
            ' A complete interior door gets both "Panel(s)" and "Frame". A non-complete one can
            ' get either or both, depending on LooseSash and LooseFrame.
            If bPriceConditionSucceeded Then
                dSetPriceModDefault = Me.CustomValue("GetInteriorDoorFrame", New NonCS_Pricing.CustomPricingValueParam(oPMC, Me.m_iPriceBookID))
                dSetPriceMod = dSetPriceModDefault
                oPMC.SetPriceModValue("Frame", dSetPriceModDefault)
                Me.AddPricingHistory("Frame", dSetPriceModDefault, CSng(i), -1!, -1, CSng(-1), "=", 85446, dSetPriceMod, False)
            End If
            ' Zero-price rule: the unit qualifies if it meets any one of LooseScreen, LooseGrille,
            ' LooseCombination, LooseGlass or LooseJambliner. The checks are ORed in that order,
            ' and the first True stops the rest from being evaluated.
            If oWinInfo_PB7.CFNotSet_IsLooseScreen Then
                oWinInfo_PB7.CF_IsLooseScreen = Me.CustomCondition("IsLooseScreen", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                oWinInfo_PB7.CFNotSet_IsLooseScreen = False
            End If
            bPriceConditionSucceeded = oWinInfo_PB7.CF_IsLooseScreen
            ' Each following block runs only while every condition before it has come back False.
            If Not bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsLooseGrille Then
                    oWinInfo_PB7.CF_IsLooseGrille = Me.CustomCondition("IsLooseGrille", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsLooseGrille = False
                End If
                bPriceConditionSucceeded = oWinInfo_PB7.CF_IsLooseGrille
            End If
            If Not bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsLooseCombination Then
                    oWinInfo_PB7.CF_IsLooseCombination = Me.CustomCondition("IsLooseCombination", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsLooseCombination = False
                End If
                bPriceConditionSucceeded = oWinInfo_PB7.CF_IsLooseCombination
            End If
            ' Here loose glass counts in favour of the rule, the reverse of its role in the Base
            ' Price alternatives. Its answer is usually already cached from those alternatives.
            If Not bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsLooseGlass Then
                    oWinInfo_PB7.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsLooseGlass = False
                End If
                bPriceConditionSucceeded = oWinInfo_PB7.CF_IsLooseGlass
            End If
            If Not bPriceConditionSucceeded Then
                If oWinInfo_PB7.CFNotSet_IsLooseJambliner Then
                    oWinInfo_PB7.CF_IsLooseJambliner = Me.CustomCondition("IsLooseJambliner", New NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    oWinInfo_PB7.CFNotSet_IsLooseJambliner = False
                End If
                bPriceConditionSucceeded = oWinInfo_PB7.CF_IsLooseJambliner
            End If
            ' Because this rule runs after the Base Price charge rule, its zero is the later write
            ' to "Base Price" for a unit that meets both rules. For example, a loose-screen unit
            ' that also met KVWPocketReplacement in the first alternative is left with zero.
            If bPriceConditionSucceeded Then
                ' A literal zero is used here; no custom value is consulted.
                dSetPriceModDefault = 0!
                dSetPriceMod = dSetPriceModDefault
                oPMC.SetPriceModValue("Base Price", dSetPriceModDefault)
                Me.AddPricingHistory("Base Price", dSetPriceModDefault, CSng(i), -1!, -1, CSng(-1), "=", 85031, dSetPriceMod, False)
            End If
            ' The next iteration reloads the container and info objects for the next index.
            i += 1
        End While
        Return
    End Sub

End Class
