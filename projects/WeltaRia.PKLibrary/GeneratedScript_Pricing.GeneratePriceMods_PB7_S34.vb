' Scales each window's perimeter-foot and square-foot price mods by rates from the pricing
' attribute table or a custom value routine, and records every change in the pricing history. For
' each window the method takes the matching entry of m_lUnitPriceMods as pmc and runs six
' condition chains in a fixed order. Each chain that passes multiplies one price mod, rounds it up
' and writes it back. Blocks one, four and five require series 32, and blocks two, three and six
' require series 37, so windows of any other series are left unchanged. Custom-condition answers
' are cached on each window's info entry and shared by all six blocks.
Imports ZALDETIA.DataServices
Imports WeltaRia.PricingLib
Imports ZALDETIA.ParadigmRuntime.UnitBuilder
Imports ZALDETIA.CompareServices.Comparers
Imports WeltaRia.UnitBuilder
Imports ZALDETIA.ParadigmRuntime
Imports ZALDETIA.ParadigmAdditional.ParadigmSingleOverrides

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Unit(OpSys) PF"

    ''' <summary>
    ''' Applies perimeter-foot and square-foot surcharges to each window of series 32 and 37.
    ''' Each window is checked against six formula blocks in turn. Every block that applies
    ''' multiplies the current value in that window's price mod container, so the order of the
    ''' blocks decides the compounded result.
    ''' </summary>
    <JitInPKCachingAttribute()> Private Sub GeneratePriceMods_PB7_S34(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' woInfo is set to Nothing once per call, not once per window. If the first window belongs
        ' to no windowset, woInfo stays Nothing while that window is priced.
        Dim woInfo As WindowSetInfo_PB7 = Nothing
        Dim pmc As PriceModContainer
        Dim wInfo As WindowInfo_PB7
        Dim gaInfo As GrilleAppInfo_PB7
        ' Every block reuses bCondition. Each block begins with a plain assignment rather than
        ' AndAlso, so no result carries over from one block into the next.
        Dim bCondition As Boolean
        ' Window index i selects entry i of both m_lUnitPriceMods and lWinInfos, so each must
        ' hold at least iWindowCount entries. A count of zero prices nothing.
        For indexWin As Integer = 0 To iWindowCount - 1
            ' All changes below go through pmc, so they land in this window's entry of
            ' m_lUnitPriceMods.
            pmc = m_lUnitPriceMods(indexWin)
            wInfo = lWinInfos(indexWin)
            ' lGaInfos uses the same window index, so it also needs at least iWindowCount entries.
            ' A shorter array makes this access throw IndexOutOfRangeException.
            gaInfo = lGaInfos(indexWin)
            'Iterate through all the windowsets to find which one the current window belongs to
            For indexWS As Integer = 0 To iWindowsetCount - 1
                ' The first windowset holding this window wins. If none holds it, woInfo keeps
                ' whatever it held before this window.
                If lWsInfos(indexWS).windowSet.Windows.Contains(wInfo.oWindow) Then
                    woInfo = lWsInfos(indexWS)
                    ' Exit For leaves only the windowset loop. Pricing for the current window
                    ' continues below.
                    Exit For
                End If
            Next
            ' In VB a variable declared in a loop body without an initializer keeps its value from
            ' the previous pass. Both variables are assigned inside the block below before they
            ' are read, so an earlier window's value never reaches this one.
            Dim myFormula As Single
            Dim valueFormula As Single
            ''   Pricing Formula
            bCondition = (wInfo.iSeriesID = 32) AndAlso (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            ' Each step below runs only while bCondition is still true, so the chain is a
            ' short-circuit AND. It needs series 32 and the answer "Oversized", then not loose
            ' glass, a rectangle, a sliding door transom, and not a KVW pocket replacement. The
            ' first step that fails leaves bCondition False, and every later step is skipped.
            If bCondition Then
                ' Each custom condition is evaluated at most once per window and cached on
                ' wInfo. The CFNotSet_ flag marks it as not yet asked. Later blocks reuse the
                ' cached answer even after earlier blocks have changed values in pmc. A test
                ' skipped by a short-circuit stays unset until some later chain reaches it.
                If wInfo.CFNotSet_IsLooseGlass Then
                    ' The condition receives a new parameter object that wraps this window's pmc
                    ' and the price book ID. Its answer can therefore depend on the price mods as
                    ' they stand when it is first asked.
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    ' The flag is cleared only after the call returns. If CustomCondition throws,
                    ' the flag stays set, and the next chain that reaches this test asks again.
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Loose glass fails the chain. bCondition stays true only when the cached answer
                ' is False.
                bCondition = Not wInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                ' IsRectangle is asked only after loose glass has been ruled out. For a
                ' loose-glass window this flag stays unset for now.
                If wInfo.CFNotSet_IsRectangle Then
                    wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsRectangle = False
                End If
                bCondition = wInfo.CF_IsRectangle
            End If
            If bCondition Then
                ' Sliding door transom is the only style this block accepts for series 32. A
                ' window of any other style ends the chain here.
                If wInfo.CFNotSet_IsSlidingDoorTransom Then
                    wInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsSlidingDoorTransom = False
                End If
                bCondition = wInfo.CF_IsSlidingDoorTransom
            End If
            If bCondition Then
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                ' The Not means the block applies only when the cached KVW pocket replacement
                ' answer is False.
                bCondition = Not wInfo.CF_KVWPocketReplacement
            End If
            ' This alternative repeats the tests of the chain above with the same inputs.
            ' Because the flags are cached, it cannot reach a different answer.
            If Not bCondition Then
                bCondition = (wInfo.iSeriesID = 32) AndAlso (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsSlidingDoorTransom Then
                        wInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = wInfo.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    ' If both alternatives fail, bCondition is False at this point and the
                    ' Perimeter Foot charge below is skipped for this window.
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            ' bCondition is true here only if at least one alternative passed fully, and the
            ' charge is applied once no matter how many alternatives matched.
            If bCondition Then
                ' These strings are declared inside the If, so they exist only while this block's
                ' charge is built.
                Dim strSeriesNum, strStyle, strFormulaCode As String

                ' The Integer series ID is converted implicitly to its decimal text, "32"
                ' here, because the lookup is keyed by string.
                strSeriesNum = wInfo.iSeriesID
                strStyle = String.Empty
                ' Series 32 windows use this Latitude SPT code. Both series 37 perimeter-foot
                ' blocks pass the Windquest code instead.
                strFormulaCode = "Geo-Radius PF Vinyl Rect Latitude SPT"

                ' The rate comes from the pricing attribute table by formula code, series and
                ' price book. The style is always empty here, so the lookup does not vary by
                ' style.
                valueFormula = DataAccess.LookupPricingAttr(strFormulaCode, "0", strSeriesNum, strStyle, m_iPriceBookID)

                myFormula = valueFormula 'Set the Formula Code Header Column value for the history screen

                ' The rate multiplies whatever Perimeter Foot holds now, including changes
                ' from earlier blocks for this window. For example, a rate of 1.1 on 12.34
                ' gives 13.574.
                valueFormula = valueFormula * pmc.GetPriceModValue("Perimeter Foot")
                ' The product is rounded up at a step of 0.05, so 13.574 becomes 13.60.
                ' Rounding happens after each block, so a second block rounds an already
                ' rounded value.
                valueFormula = Round(valueFormula, 0.05, RoundingDirections.Up)
                ' The rounded value replaces the stored one, and later blocks read it back as
                ' their new base.
                pmc.SetPriceModValue("Perimeter Foot", valueFormula)

                ' The history gets the rounded result plus the raw rate kept in myFormula.
                ' That is why myFormula has to be saved before the multiply above overwrites
                ' valueFormula.
                MyBase.AddPricingHistory("Perimeter Foot", valueFormula, indexWin, -1, -1, -1, "x", 85765, myFormula, True)
            End If
            ' These sit in the same loop body as myFormula and valueFormula, so they need
            ' different names. Nothing from the first block's variables is read here.
            Dim myFormula_1 As Single
            Dim valueFormula_1 As Single
            ''   Pricing Formula
            bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            ' In this alternative the style test runs before the glass and shape tests. The
            ' order only changes which flags get evaluated and cached, not whether the chain
            ' passes.
            If bCondition Then
                ' In this first series 37 alternative, IsCasementAwningTransom is the first custom
                ' condition asked. A window of another style caches only this flag before the next
                ' alternative is tried.
                If wInfo.CFNotSet_IsCasementAwningTransom Then
                    wInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bCondition = wInfo.CF_IsCasementAwningTransom
            End If
            If bCondition Then
                If wInfo.CFNotSet_IsLooseGlass Then
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not wInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If wInfo.CFNotSet_IsRectangle Then
                    wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsRectangle = False
                End If
                bCondition = wInfo.CF_IsRectangle
            End If
            If bCondition Then
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bCondition = Not wInfo.CF_KVWPocketReplacement
            End If
            ' The remaining alternatives test, in order: casement awning picture, double hung
            ' studio, double hung transom, single hung transom, sliding door transom, swinging
            ' door transom, and single hung studio. The first one that passes ends the search.
            If Not bCondition Then
                bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCondition Then
                    ' Through the double hung transom alternative, the style is the first custom
                    ' test. From the single hung transom alternative on, loose glass and rectangle
                    ' are tested before the style.
                    If wInfo.CFNotSet_IsCasementAwningPicture Then
                        wInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsCasementAwningPicture = False
                    End If
                    bCondition = wInfo.CF_IsCasementAwningPicture
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                ' Each alternative repeats the series and size test. A window that is not series
                ' 37, or not "Oversized", fails every alternative at its first step and asks no
                ' custom condition.
                bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCondition Then
                    If wInfo.CFNotSet_IsDoubleHungStudio Then
                        wInfo.CF_IsDoubleHungStudio = CustomCondition("IsDoubleHungStudio", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsDoubleHungStudio = False
                    End If
                    bCondition = wInfo.CF_IsDoubleHungStudio
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCondition Then
                    ' As in the other alternatives, the style flag is cached on wInfo. The third
                    ' block can read these cached answers without calling CustomCondition again.
                    If wInfo.CFNotSet_IsDoubleHungTransom Then
                        wInfo.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bCondition = wInfo.CF_IsDoubleHungTransom
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                ' From here the style test moves to third place. A loose-glass or non-rectangle
                ' window therefore stops before any of the last four style flags is asked.
                bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsSingleHungTransom Then
                        wInfo.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsSingleHungTransom = False
                    End If
                    bCondition = wInfo.CF_IsSingleHungTransom
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    ' This is the same cached IsSlidingDoorTransom flag that the first block's
                    ' chain uses. The series tests keep the two blocks apart, since a window is
                    ' either series 32 or series 37.
                    If wInfo.CFNotSet_IsSlidingDoorTransom Then
                        wInfo.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCondition = wInfo.CF_IsSlidingDoorTransom
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsSwingingDoorTransom Then
                        wInfo.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCondition = wInfo.CF_IsSwingingDoorTransom
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                ' This is the last alternative of the second block. Only single hung studio
                ' remains as an accepted style.
                bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsSingleHungStudio Then
                        wInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bCondition = wInfo.CF_IsSingleHungStudio
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    ' If this last alternative fails as well, bCondition stays False, and the
                    ' second block charges nothing for this window.
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            ' This uses the same formula code as the third block below. A window that passes
            ' both chains has its perimeter-foot value multiplied by that rate twice.
            If bCondition Then
                Dim strSeriesNum_1, strStyle_1, strFormulaCode_1 As String

                ' As in the first block, the Integer series ID becomes its decimal text, "37"
                ' here, because every alternative required series 37.
                strSeriesNum_1 = wInfo.iSeriesID
                strStyle_1 = String.Empty
                strFormulaCode_1 = "Geo-Radius PF Vinyl Rect Windquest"

                valueFormula_1 = DataAccess.LookupPricingAttr(strFormulaCode_1, "0", strSeriesNum_1, strStyle_1, m_iPriceBookID)

                myFormula_1 = valueFormula_1 'Set the Formula Code Header Column value for the history screen

                ' When a window also passes the third block, this step runs first. With a rate of
                ' 1.1 and a Perimeter Foot of 12.34, it stores 13.60, and the third block then
                ' multiplies 13.60 rather than 12.34.
                valueFormula_1 = valueFormula_1 * pmc.GetPriceModValue("Perimeter Foot")
                valueFormula_1 = Round(valueFormula_1, 0.05, RoundingDirections.Up)
                ' The value is written back before the history call, so the history records the
                ' value now stored in pmc.
                pmc.SetPriceModValue("Perimeter Foot", valueFormula_1)

                ' Each block passes a different constant in this position, 85765 through 85770 in
                ' block order, along with the same -1 arguments and "x".
                MyBase.AddPricingHistory("Perimeter Foot", valueFormula_1, indexWin, -1, -1, -1, "x", 85766, myFormula_1, True)
            End If
            Dim myFormula_2 As Single
            Dim valueFormula_2 As Single
            ''   Pricing Formula
            bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.DV27_FrameHeightValue > 72)
            ' The performance answer counts only while its question is visible, so an answer
            ' left on a hidden question adds no charge. Answers are matched to these literal
            ' texts, so a reworded answer in the data would stop the match.
            bCondition = bCondition AndAlso (wInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4") AndAlso IsVisible(wInfo.Q26_Performance_Performance)
            ' The rest of this chain requires not loose glass, rectangle, single hung, and not
            ' a KVW pocket replacement.
            If bCondition Then
                ' IsLooseGlass may already be cached from the second block. In that case this step
                ' reads the earlier answer without calling CustomCondition again.
                If wInfo.CFNotSet_IsLooseGlass Then
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not wInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If wInfo.CFNotSet_IsRectangle Then
                    wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsRectangle = False
                End If
                bCondition = wInfo.CF_IsRectangle
            End If
            If bCondition Then
                ' IsSingleHung has its own flag, separate from IsSingleHungTransom and
                ' IsSingleHungStudio in the second block. Asking one does not set the others.
                If wInfo.CFNotSet_IsSingleHung Then
                    wInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsSingleHung = False
                End If
                bCondition = wInfo.CF_IsSingleHung
            End If
            If bCondition Then
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                ' If this first alternative passes, the three alternatives below are skipped,
                ' because each starts with If Not bCondition.
                bCondition = Not wInfo.CF_KVWPocketReplacement
            End If
            ' The alternatives differ only in the accepted performance answer. The four texts
            ' are "Impact Missile D - Zone 4", "High Velocity Hurricane Zone", and each of
            ' those followed by " - Not Rated".
            If Not bCondition Then
                ' The height test is strict, so a frame height of exactly 72 fails every
                ' alternative of this block.
                bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.DV27_FrameHeightValue > 72)
                ' AndAlso evaluates left to right and stops at the first False. IsVisible is
                ' therefore asked only for a series 37 window over 72 whose answer matches this
                ' text.
                bCondition = bCondition AndAlso (wInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone") AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsSingleHung Then
                        wInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = wInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.DV27_FrameHeightValue > 72)
                ' The " - Not Rated" answers are separate strings, so each needs its own
                ' alternative. A match on "Impact Missile D - Zone 4" does not cover this longer
                ' text.
                bCondition = bCondition AndAlso (wInfo.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4 - Not Rated") AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsSingleHung Then
                        wInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = wInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                bCondition = (wInfo.iSeriesID = 37) AndAlso (wInfo.DV27_FrameHeightValue > 72)
                ' This is the last alternative. If it fails too, bCondition stays False and the
                ' block below does no work for this window.
                bCondition = bCondition AndAlso (wInfo.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone - Not Rated") AndAlso IsVisible(wInfo.Q26_Performance_Performance)
                If bCondition Then
                    If wInfo.CFNotSet_IsLooseGlass Then
                        wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not wInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsRectangle Then
                        wInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsRectangle = False
                    End If
                    bCondition = wInfo.CF_IsRectangle
                End If
                If bCondition Then
                    If wInfo.CFNotSet_IsSingleHung Then
                        wInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_IsSingleHung = False
                    End If
                    bCondition = wInfo.CF_IsSingleHung
                End If
                If bCondition Then
                    If wInfo.CFNotSet_KVWPocketReplacement Then
                        wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        wInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bCondition = Not wInfo.CF_KVWPocketReplacement
                End If
            End If
            ' This block applies after the second block has already run, so for a window that
            ' matched both, valueFormula_2 multiplies a Perimeter Foot value that has already
            ' been scaled and rounded once.
            If bCondition Then
                Dim strSeriesNum_2, strStyle_2, strFormulaCode_2 As String

                ' The conversion is the same as in the second block. Every alternative above
                ' required series 37, so the text is "37".
                strSeriesNum_2 = wInfo.iSeriesID
                strStyle_2 = String.Empty
                strFormulaCode_2 = "Geo-Radius PF Vinyl Rect Windquest"

                valueFormula_2 = DataAccess.LookupPricingAttr(strFormulaCode_2, "0", strSeriesNum_2, strStyle_2, m_iPriceBookID)

                myFormula_2 = valueFormula_2 'Set the Formula Code Header Column value for the history screen

                ' Continuing the earlier example, 1.1 times 13.60 gives 14.96, which rounds up to
                ' 15.00. The compounded value is higher than a single 1.1 charge on 12.34 would
                ' give.
                valueFormula_2 = valueFormula_2 * pmc.GetPriceModValue("Perimeter Foot")
                valueFormula_2 = Round(valueFormula_2, 0.05, RoundingDirections.Up)
                ' The square-foot blocks below multiply Square Foot, not this value. Their own
                ' arithmetic does not use this write.
                pmc.SetPriceModValue("Perimeter Foot", valueFormula_2)

                MyBase.AddPricingHistory("Perimeter Foot", valueFormula_2, indexWin, -1, -1, -1, "x", 85767, myFormula_2, True)
            End If
            ''   Pricing Formula
            bCondition = (wInfo.iSeriesID = 32)
            ' The fourth block needs series 32, not loose glass, and a special radius. Unlike the
            ' other five blocks, it does not test KVW pocket replacement.
            If bCondition Then
                If wInfo.CFNotSet_IsLooseGlass Then
                    ' For an oversized series 32 window, the first block has already cached this
                    ' answer. For other series 32 windows, this may be the first call.
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not wInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                ' IsSpecialRadius appears only in this block, so this is the only place in the
                ' method where it can be asked.
                If wInfo.CFNotSet_IsSpecialRadius Then
                    wInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsSpecialRadius = False
                End If
                bCondition = wInfo.CF_IsSpecialRadius
            End If
            If bCondition Then
                ' These are declared inside the If. The two later square-foot blocks declare their
                ' own names with _1 and _2.
                Dim mySQFTCustom, valueSQFTCustom As Single

                ' The multiplier comes from a custom value routine given this window's pmc and
                ' the price book, not from the attribute table.
                valueSQFTCustom = Me.CustomValue("ReturnSpecialSqFtChargeKVW", New CustomPricingValueParam(pmc, m_iPriceBookID))

                mySQFTCustom = valueSQFTCustom 'Set the Sq Ft Custom Header Column value for the history screen

                ' As with perimeter foot, this multiplies the current Square Foot value and
                ' rounds up at a 0.05 step. For example, 1.2 times 20.03 gives 24.036, which
                ' rounds to 24.05.
                valueSQFTCustom = valueSQFTCustom * pmc.GetPriceModValue("Square Foot")
                valueSQFTCustom = Round(valueSQFTCustom, 0.05, RoundingDirections.Up)
                ' Block five reads Square Foot back after this write. A series 32 window that
                ' passes both blocks has its Square Foot multiplied twice, and each result is
                ' rounded.
                pmc.SetPriceModValue("Square Foot", valueSQFTCustom)

                ' As in the perimeter-foot blocks, the history gets the rounded result and the raw
                ' multiplier, tied to indexWin.
                MyBase.AddPricingHistory("Square Foot", valueSQFTCustom, indexWin, -1, -1, -1, "x", 85768, mySQFTCustom, True)
            End If
            ''   Pricing Formula
            bCondition = (wInfo.iSeriesID = 32)
            ' The fifth block needs series 32, GeoPrice, not loose glass, and not a KVW pocket
            ' replacement. GeoPrice is tested first, so a window without it stops before the other
            ' two tests.
            If bCondition Then
                If wInfo.CFNotSet_GeoPrice Then
                    ' Block six also tests GeoPrice, but only for series 37. For any one window,
                    ' at most one of the two blocks can ask this condition.
                    wInfo.CF_GeoPrice = CustomCondition("GeoPrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_GeoPrice = False
                End If
                bCondition = wInfo.CF_GeoPrice
            End If
            If bCondition Then
                If wInfo.CFNotSet_IsLooseGlass Then
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not wInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bCondition = Not wInfo.CF_KVWPocketReplacement
            End If
            If bCondition Then
                Dim mySQFTCustom_1, valueSQFTCustom_1 As Single

                ' CustomValue is called again rather than reusing block four's multiplier. It
                ' receives pmc after block four may have changed Square Foot, so the two calls
                ' need not return the same number.
                valueSQFTCustom_1 = Me.CustomValue("ReturnSpecialSqFtChargeKVW", New CustomPricingValueParam(pmc, m_iPriceBookID))

                mySQFTCustom_1 = valueSQFTCustom_1 'Set the Sq Ft Custom Header Column value for the history screen

                ' Continuing the earlier example, if block four stored 24.05 and this multiplier
                ' is 1.2, the product 28.86 rounds up to 28.90.
                valueSQFTCustom_1 = valueSQFTCustom_1 * pmc.GetPriceModValue("Square Foot")
                valueSQFTCustom_1 = Round(valueSQFTCustom_1, 0.05, RoundingDirections.Up)
                pmc.SetPriceModValue("Square Foot", valueSQFTCustom_1)

                MyBase.AddPricingHistory("Square Foot", valueSQFTCustom_1, indexWin, -1, -1, -1, "x", 85769, mySQFTCustom_1, True)
            End If
            ''   Pricing Formula
            bCondition = (wInfo.iSeriesID = 37)
            ' This block requires series 37, so it never applies to the same window as block four
            ' or five. Apart from the series test, its chain matches block five.
            If bCondition Then
                If wInfo.CFNotSet_GeoPrice Then
                    wInfo.CF_GeoPrice = CustomCondition("GeoPrice", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_GeoPrice = False
                End If
                bCondition = wInfo.CF_GeoPrice
            End If
            If bCondition Then
                If wInfo.CFNotSet_IsLooseGlass Then
                    wInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not wInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If wInfo.CFNotSet_KVWPocketReplacement Then
                    wInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    wInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bCondition = Not wInfo.CF_KVWPocketReplacement
            End If
            If bCondition Then
                Dim mySQFTCustom_2, valueSQFTCustom_2 As Single

                ' This is the only square-foot change a series 37 window can receive in this
                ' method, because blocks four and five require series 32.
                valueSQFTCustom_2 = Me.CustomValue("ReturnSpecialSqFtChargeKVW", New CustomPricingValueParam(pmc, m_iPriceBookID))

                mySQFTCustom_2 = valueSQFTCustom_2 'Set the Sq Ft Custom Header Column value for the history screen

                valueSQFTCustom_2 = valueSQFTCustom_2 * pmc.GetPriceModValue("Square Foot")
                valueSQFTCustom_2 = Round(valueSQFTCustom_2, 0.05, RoundingDirections.Up)
                ' After this write the loop moves on to the next window. The method does not
                ' return to earlier windows, so each window's price mods are final for this call
                ' once its pass ends.
                pmc.SetPriceModValue("Square Foot", valueSQFTCustom_2)

                ' The sixth block passes the last constant of the sequence. As in every block, the
                ' history call follows the write to pmc.
                MyBase.AddPricingHistory("Square Foot", valueSQFTCustom_2, indexWin, -1, -1, -1, "x", 85770, mySQFTCustom_2, True)
            End If
        Next
    End Sub

#End Region '#Unit(OpSys) - PF

End Class
