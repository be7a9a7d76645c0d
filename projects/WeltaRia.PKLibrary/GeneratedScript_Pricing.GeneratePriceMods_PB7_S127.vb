' Applies a fixed sequence of insulated-glass pricing rules to every window unit in turn. For each
' window index it pairs the price-mod container from m_lUnitPriceMods with the WindowInfo_PB7 at
' the same position. It then tests the series number, nominal size, glass answer and
' glass-question visibility before asking CustomCondition for further yes/no checks. The answers
' to those checks are cached on the window info through paired CF_ and CFNotSet_ fields. Rules
' logged with '=' overwrite the "Insulated Glass Deduct" mod with a DimensionalLookup result,
' while rules logged with '+' add the looked-up amount onto the current "Base Price". Each firing
' rule writes an AddPricingHistory entry tagged with its own rule number, so rule order decides
' which value is written last and the order of the history.
Option Strict Off
Option Explicit On
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing
#Region "Start of generated code"

    ''' <summary>
    ''' Windows 0 to iWindowCount - 1 are priced. m_lUnitPriceMods, lWinInfos and lGaInfos must each
    ''' hold at least iWindowCount entries, and lWsInfos at least iWindowsetCount, or the indexing
    ''' throws. With iWindowCount of zero or less the loop body never runs and no price mod is
    ''' touched. The rule blocks run in a fixed order inside the loop. A later '+' block sees any
    ''' Base Price change an earlier block made for the same window, because it reads the current
    ''' value before adding.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S127(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        Dim iCounter As Integer
        Dim iCurIndex As Integer
        ' The current window's price-mod container. Every rule below writes into it, and it is
        ' also the object handed to CustomCondition inside CustomPricingConditionParam, together
        ' with m_iPriceBookID.
        Dim oFramePM As PriceModContainer
        ' dOrigValue keeps the raw lookup amount apart from dNewValue, so the history can show
        ' both the looked-up figure and the resulting mod value. Both are Single, so sums carry
        ' single-precision rounding.
        Dim dOrigValue As Single
        Dim dNewValue As Single
        Dim oGAInfo As GrilleAppInfo_PB7
        ' Running result of the rule being tested. Each rule block reassigns it from scratch at
        ' its first line, so no outcome carries over from one rule into the next.
        Dim bRule As Boolean
        Dim oCurWSInfo As WindowSetInfo_PB7
        Dim oWindowInfo As WindowInfo_PB7
        ' Starts as Nothing; the window-set search below replaces it only when it finds a match.
        oCurWSInfo = Nothing


        ' One pass per window index. The same index selects the container, the window info and the
        ' grille info, so those three lists must be in the same order.
        For iCurIndex = 0 To iWindowCount - 1
            ' Entry iCurIndex of m_lUnitPriceMods must belong to the window at
            ' lWinInfos(iCurIndex), because all writes below go to this container for that window.
            oFramePM = m_lUnitPriceMods(iCurIndex)
            oWindowInfo = lWinInfos(iCurIndex)
            oGAInfo = lGaInfos(iCurIndex)


            'get the window set info for this window.
            For iCounter = 0 To iWindowsetCount - 1
                ' Linear search over the window sets. Exit For stops at the first set whose
                ' Windows collection holds this window, so a window listed in two sets takes the
                ' earlier one.
                If lWsInfos(iCounter).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oCurWSInfo = lWsInfos(iCounter)
                    Exit For
                End If
            Next iCounter


            ' Rule 86308, first alternative: series 32, size answer other than "Oversized", glass
            ' answered "Insulated" and the glass question visible, followed by the custom checks.
            ' AndAlso stops at the first False, and the If chains below do the same. As a result,
            ' CustomCondition is called only for windows that already pass the plain tests, and
            ' only up to the first failing check.
            bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Insulated")
            ' The glass answer counts only when the glass question is visible. A stored
            ' "Insulated" answer on a hidden question does not satisfy this rule.
            bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
            If bRule Then
                ' A True CFNotSet_ flag means the condition has not been evaluated for this window
                ' yet. The first rule that needs it calls CustomCondition, stores the answer in
                ' CF_ and clears the flag. Every later rule in this method then reuses the stored
                ' answer instead of calling again. The store must come before the flag is cleared;
                ' otherwise later rules would read a CF_ value that was never set from this call.
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Negated: a window for which IsLooseFrameOrSash is True fails this rule.
                bRule = Not oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseGlass Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                ' Negated as well: loose glass also disqualifies.
                bRule = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsPictureSlider Then
                    oWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsPictureSlider = False
                End If
                ' Required True, unlike the negated checks around it: only windows for which
                ' IsPictureSlider holds go on.
                bRule = oWindowInfo.CF_IsPictureSlider
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                ' The pocket-replacement check closes nearly every chain in this method as a
                ' negated test, so any window for which KVWPocketReplacement is True gets none of
                ' the changes that check guards.
                bRule = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative, tried only when the first failed. It is the same chain but for
            ' "Single Glazed" glass, so the two branches act as an OR over the two glass answers.
            ' Conditions cached during the first branch are reused here without new calls. For
            ' example, if the first branch failed only at the glass answer, no custom condition
            ' has been evaluated yet, and this branch makes the first calls.
            If Not bRule Then
                bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Single Glazed")
                bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                If bRule Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                        oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bRule = Not oWindowInfo.CF_IsLooseFrameOrSash
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRule = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_IsPictureSlider Then
                        oWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsPictureSlider = False
                    End If
                    bRule = oWindowInfo.CF_IsPictureSlider
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bRule = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' The deduct is replaced, not added to. The lookup result becomes the whole "Insulated
            ' Glass Deduct" value and is logged with '=', so dOrigValue and dNewValue are equal in
            ' this entry.
            If bRule Then
                ' Looks up the "LatitudePSLInsDeduct" table for the window's containing unit in
                ' the Unit dimension set, rounding by width first. The Nothing and False arguments
                ' are the same in every lookup here.
                dNewValue = DimensionalLookup(oFramePM.ContainingUnit, Nothing, DimensionSets.Unit, False, WeltaRia.Data.RoundFirst.Width, "LatitudePSLInsDeduct", Nothing)
                dOrigValue = dNewValue
                oFramePM.SetPriceModValue("Insulated Glass Deduct", dNewValue)
                ' Records the change for unit iCurIndex under rule 86308. The -1 arguments and the
                ' -1 cast to SubUnitTypes are identical in every history call in this method; only
                ' the mod name, the two values, the operator and the rule number vary.
                AddPricingHistory("Insulated Glass Deduct", dNewValue, iCurIndex, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86308, dOrigValue, False)
            End If


            ' Rule 86309 has three alternatives. Each needs a series 32 picture slider that is not
            ' "Oversized" and has no pocket replacement. The window must then be either a loose
            ' frame with any glass answer, or a loose sash with visible "Insulated" or "Single
            ' Glazed" glass. This first alternative, the loose frame, skips the glass test
            ' altogether.
            bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseFrame Then
                    oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Required True here, while the deduct rule above required IsLooseFrameOrSash to
                ' be False. This rule adjusts Base Price for loose parts, and the '=' rules cover
                ' complete units.
                bRule = oWindowInfo.CF_IsLooseFrame
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsPictureSlider Then
                    oWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsPictureSlider = False
                End If
                bRule = oWindowInfo.CF_IsPictureSlider
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bRule = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative, entered only when the loose-frame alternative failed: a loose
            ' sash with visible "Insulated" glass.
            If Not bRule Then
                bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Insulated")
                bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                If bRule Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    ' IsLooseSash is a separate cached condition from IsLooseFrameOrSash, so it
                    ' triggers its own CustomCondition call the first time any rule reaches it.
                    bRule = oWindowInfo.CF_IsLooseSash
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_IsPictureSlider Then
                        oWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsPictureSlider = False
                    End If
                    bRule = oWindowInfo.CF_IsPictureSlider
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bRule = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative: the same as the second, but for "Single Glazed" glass. It runs
            ' only when both earlier alternatives failed.
            If Not bRule Then
                bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Single Glazed")
                bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                If bRule Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bRule = oWindowInfo.CF_IsLooseSash
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_IsPictureSlider Then
                        oWindowInfo.CF_IsPictureSlider = CustomCondition("IsPictureSlider", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsPictureSlider = False
                    End If
                    bRule = oWindowInfo.CF_IsPictureSlider
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bRule = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Adds rather than replaces. The same LatitudePSLInsDeduct amount that rule 86308
            ' writes as a deduct is added onto the current "Base Price" here.
            If bRule Then
                dNewValue = DimensionalLookup(oFramePM.ContainingUnit, Nothing, DimensionSets.Unit, False, WeltaRia.Data.RoundFirst.Width, "LatitudePSLInsDeduct", Nothing)
                dOrigValue = dNewValue
                ' Worked example: a lookup of 12.5 and a Base Price of 300 give dNewValue 312.5.
                ' The history then receives 312.5 as the new value and 12.5 as the original, with
                ' '+'.
                dNewValue += oFramePM.GetPriceModValue("Base Price")
                oFramePM.SetPriceModValue("Base Price", dNewValue)
                AddPricingHistory("Base Price", dNewValue, iCurIndex, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 86309, dOrigValue, False)
            End If


            ' Rule 86310 follows the pattern of rule 86308 for single-hung studio windows and uses
            ' the "LatitudeSHSInsDeduct" table. Unlike 86308, it checks only for loose glass and
            ' has no loose-frame-or-sash check.
            bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Insulated")
            bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseGlass Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bRule = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsSingleHungStudio Then
                    oWindowInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSingleHungStudio = False
                End If
                ' Required True: only windows for which IsSingleHungStudio holds pass.
                bRule = oWindowInfo.CF_IsSingleHungStudio
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bRule = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Single-glazed alternative of rule 86310, tried only when the insulated branch
            ' failed.
            If Not bRule Then
                bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Single Glazed")
                bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                If bRule Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then
                        oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bRule = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_IsSingleHungStudio Then
                        oWindowInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bRule = oWindowInfo.CF_IsSingleHungStudio
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bRule = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Writes the SHS amount as the whole deduct, logged with '=' under 86310. If an
            ' earlier deduct rule also fired for this window, both calls write the same mod and
            ' this one runs later.
            If bRule Then
                dNewValue = DimensionalLookup(oFramePM.ContainingUnit, Nothing, DimensionSets.Unit, False, WeltaRia.Data.RoundFirst.Width, "LatitudeSHSInsDeduct", Nothing)
                dOrigValue = dNewValue
                oFramePM.SetPriceModValue("Insulated Glass Deduct", dNewValue)
                AddPricingHistory("Insulated Glass Deduct", dNewValue, iCurIndex, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86310, dOrigValue, False)
            End If


            ' Rule 86311 adds the SHS amount to Base Price for series 32 single-hung studios that
            ' are not "Oversized" and have no pocket replacement. The window must be either a
            ' loose frame with any glass answer or, in the second alternative, have "No Glass"
            ' answered with the glass question visible. Neither alternative consults IsLooseSash.
            bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseFrame Then
                    oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                bRule = oWindowInfo.CF_IsLooseFrame
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsSingleHungStudio Then
                    oWindowInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSingleHungStudio = False
                End If
                bRule = oWindowInfo.CF_IsSingleHungStudio
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bRule = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            If Not bRule Then
                bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' The only test in this method that looks for a "No Glass" answer.
                bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "No Glass")
                bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                If bRule Then
                    If oWindowInfo.CFNotSet_IsSingleHungStudio Then
                        oWindowInfo.CF_IsSingleHungStudio = CustomCondition("IsSingleHungStudio", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHungStudio = False
                    End If
                    bRule = oWindowInfo.CF_IsSingleHungStudio
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bRule = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' If rule 86309 also added to Base Price for this window, the amounts stack, since
            ' each add reads the current value first. For example, 300 plus 10 and then plus 15
            ' leaves 325, and the history logs 310 and then 325.
            If bRule Then
                dNewValue = DimensionalLookup(oFramePM.ContainingUnit, Nothing, DimensionSets.Unit, False, WeltaRia.Data.RoundFirst.Width, "LatitudeSHSInsDeduct", Nothing)
                dOrigValue = dNewValue
                dNewValue += oFramePM.GetPriceModValue("Base Price")
                oFramePM.SetPriceModValue("Base Price", dNewValue)
                AddPricingHistory("Base Price", dNewValue, iCurIndex, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 86311, dOrigValue, False)
            End If


            ' Rule 86312 is the first rule for series 37. It needs insulated, visible glass on an
            ' impact, rectangular, single-hung window that is not a loose frame or sash, has no
            ' loose glass, has IsWindquestSHPricedAsUI False and has no pocket replacement. It has
            ' no second alternative, so a failure at any step leaves the deduct untouched.
            bRule = (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Insulated")
            bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
            If bRule Then
                If oWindowInfo.CFNotSet_IsImpact Then
                    oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsImpact = False
                End If
                ' Required True here; rule 86316 below requires the same cached answer to be
                ' False, so a window can satisfy at most one of the two.
                bRule = oWindowInfo.CF_IsImpact
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bRule = Not oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseGlass Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bRule = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsRectangle Then
                    oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsRectangle = False
                End If
                bRule = oWindowInfo.CF_IsRectangle
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsSingleHung Then
                    oWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSingleHung = False
                End If
                bRule = oWindowInfo.CF_IsSingleHung
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsWindquestSHPricedAsUI Then
                    oWindowInfo.CF_IsWindquestSHPricedAsUI = CustomCondition("IsWindquestSHPricedAsUI", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsWindquestSHPricedAsUI = False
                End If
                ' The only rule in this method that consults IsWindquestSHPricedAsUI, and it is a
                ' negated test.
                bRule = Not oWindowInfo.CF_IsWindquestSHPricedAsUI
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bRule = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Writes the impact table amount as the whole deduct, logged with '=' under rule
            ' 86312.
            If bRule Then
                dNewValue = DimensionalLookup(oFramePM.ContainingUnit, Nothing, DimensionSets.Unit, False, WeltaRia.Data.RoundFirst.Width, "WindquestSHInsDeduct-Impact", Nothing)
                dOrigValue = dNewValue
                oFramePM.SetPriceModValue("Insulated Glass Deduct", dNewValue)
                AddPricingHistory("Insulated Glass Deduct", dNewValue, iCurIndex, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86312, dOrigValue, False)
            End If


            ' Rule 86313 adds the impact amount to Base Price for series 37 impact single-hung
            ' windows that are not "Oversized" and have no pocket replacement. The window must be
            ' a loose frame with any glass answer or a loose sash with visible "Insulated" glass.
            ' Neither alternative checks IsRectangle.
            bRule = (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bRule Then
                If oWindowInfo.CFNotSet_IsImpact Then
                    oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsImpact = False
                End If
                bRule = oWindowInfo.CF_IsImpact
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseFrame Then
                    oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                bRule = oWindowInfo.CF_IsLooseFrame
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsSingleHung Then
                    oWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSingleHung = False
                End If
                bRule = oWindowInfo.CF_IsSingleHung
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bRule = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative of rule 86313: a loose sash with visible "Insulated" glass. It
            ' reuses any IsImpact and IsSingleHung answers cached by the first alternative.
            If Not bRule Then
                bRule = (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Insulated")
                bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                If bRule Then
                    If oWindowInfo.CFNotSet_IsImpact Then
                        oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsImpact = False
                    End If
                    bRule = oWindowInfo.CF_IsImpact
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bRule = oWindowInfo.CF_IsLooseSash
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_IsSingleHung Then
                        oWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsSingleHung = False
                    End If
                    bRule = oWindowInfo.CF_IsSingleHung
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bRule = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Adds the "WindquestSHInsDeduct-Impact" amount onto the current Base Price and logs
            ' the new total and the added amount with '+' under rule 86313.
            If bRule Then
                dNewValue = DimensionalLookup(oFramePM.ContainingUnit, Nothing, DimensionSets.Unit, False, WeltaRia.Data.RoundFirst.Width, "WindquestSHInsDeduct-Impact", Nothing)
                dOrigValue = dNewValue
                dNewValue += oFramePM.GetPriceModValue("Base Price")
                oFramePM.SetPriceModValue("Base Price", dNewValue)
                AddPricingHistory("Base Price", dNewValue, iCurIndex, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 86313, dOrigValue, False)
            End If


            ' Rule 86314 repeats the pattern of rule 86308 for triple sliders with the
            ' "LatitudeTSLInsDeduct" table, but only for "Insulated" glass; there is no "Single
            ' Glazed" alternative.
            bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Insulated")
            bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bRule = Not oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseGlass Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bRule = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsTripleSlider Then
                    oWindowInfo.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsTripleSlider = False
                End If
                ' Required True: only windows for which IsTripleSlider holds pass.
                bRule = oWindowInfo.CF_IsTripleSlider
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bRule = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Another '=' write to "Insulated Glass Deduct". If a window also passed an earlier
            ' deduct rule, both calls target the same mod and this one runs later.
            If bRule Then
                dNewValue = DimensionalLookup(oFramePM.ContainingUnit, Nothing, DimensionSets.Unit, False, WeltaRia.Data.RoundFirst.Width, "LatitudeTSLInsDeduct", Nothing)
                dOrigValue = dNewValue
                oFramePM.SetPriceModValue("Insulated Glass Deduct", dNewValue)
                AddPricingHistory("Insulated Glass Deduct", dNewValue, iCurIndex, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86314, dOrigValue, False)
            End If


            ' Rule 86315 adds the TSL amount to Base Price for series 32 triple sliders that are
            ' not "Oversized" and have no pocket replacement. The window must be either a loose
            ' frame with any glass answer or a loose sash with visible "Insulated" glass. Again
            ' there is no "Single Glazed" alternative.
            bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseFrame Then
                    oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                bRule = oWindowInfo.CF_IsLooseFrame
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsTripleSlider Then
                    oWindowInfo.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsTripleSlider = False
                End If
                bRule = oWindowInfo.CF_IsTripleSlider
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bRule = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative of rule 86315, entered only when the loose-frame alternative
            ' failed.
            If Not bRule Then
                bRule = (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Insulated")
                bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
                If bRule Then
                    If oWindowInfo.CFNotSet_IsLooseSash Then
                        oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    bRule = oWindowInfo.CF_IsLooseSash
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_IsTripleSlider Then
                        oWindowInfo.CF_IsTripleSlider = CustomCondition("IsTripleSlider", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_IsTripleSlider = False
                    End If
                    bRule = oWindowInfo.CF_IsTripleSlider
                End If
                If bRule Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                        oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                        oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    End If
                    bRule = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Adds the "LatitudeTSLInsDeduct" amount onto the current Base Price, with '+' under
            ' rule 86315.
            If bRule Then
                dNewValue = DimensionalLookup(oFramePM.ContainingUnit, Nothing, DimensionSets.Unit, False, WeltaRia.Data.RoundFirst.Width, "LatitudeTSLInsDeduct", Nothing)
                dOrigValue = dNewValue
                dNewValue += oFramePM.GetPriceModValue("Base Price")
                oFramePM.SetPriceModValue("Base Price", dNewValue)
                AddPricingHistory("Base Price", dNewValue, iCurIndex, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 86315, dOrigValue, False)
            End If


            ' Rule 86316 is the non-impact counterpart of rule 86312. It has the same insulated,
            ' visible glass, loose frame or sash, loose glass, rectangle, single-hung and pocket
            ' checks, but it has no IsWindquestSHPricedAsUI check.
            bRule = (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bRule = bRule AndAlso (oWindowInfo.QV23_Glass_GlassAnswer = "Insulated")
            bRule = bRule AndAlso IsVisible(oWindowInfo.Q23_Glass_Glass)
            If bRule Then
                If oWindowInfo.CFNotSet_IsImpact Then
                    oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsImpact = False
                End If
                ' Negated, unlike rule 86312. Both rules read the same cached IsImpact value, so a
                ' window passes the impact test of one rule or the other, never both.
                bRule = Not oWindowInfo.CF_IsImpact
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then
                    oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bRule = Not oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsLooseGlass Then
                    oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsLooseGlass = False
                End If
                bRule = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsRectangle Then
                    oWindowInfo.CF_IsRectangle = CustomCondition("IsRectangle", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsRectangle = False
                End If
                bRule = oWindowInfo.CF_IsRectangle
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_IsSingleHung Then
                    oWindowInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_IsSingleHung = False
                End If
                bRule = oWindowInfo.CF_IsSingleHung
            End If
            If bRule Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then
                    oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oFramePM, m_iPriceBookID))
                    oWindowInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bRule = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            If bRule Then
                ' The only lookup here that uses RoundFirst.Both instead of RoundFirst.Width; it
                ' reads the "WindquestSHInsDeduct-NonImpact" table.
                dNewValue = DimensionalLookup(oFramePM.ContainingUnit, Nothing, DimensionSets.Unit, False, WeltaRia.Data.RoundFirst.Both, "WindquestSHInsDeduct-NonImpact", Nothing)
                dOrigValue = dNewValue
                oFramePM.SetPriceModValue("Insulated Glass Deduct", dNewValue)
                ' Logged with '=' under rule 86316 as the last rule for this window, before the
                ' loop moves to the next index.
                AddPricingHistory("Insulated Glass Deduct", dNewValue, iCurIndex, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "=", 86316, dOrigValue, False)
            End If

        Next iCurIndex

    End Sub
#End Region

End Class
