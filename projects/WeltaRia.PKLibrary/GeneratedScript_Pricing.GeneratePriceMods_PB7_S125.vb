' Adds window price modifiers for one price book by walking every window and applying seven
' ordered rules to that window's price-mod container. Each rule ORs together one or more
' alternative groups. A group first tests plain window fields (type pair, series, configuration,
' nominal size and glass answer). Only if those pass does it ask CustomCondition for named flags,
' caching each result on the window info so later rules reuse it. A matching rule fetches a value
' with DimensionalLookup and then either sets Insulated Glass Deduct or adds onto Base Price,
' logging the change with AddPricingHistory. Deduct rules overwrite and base rules accumulate, so
' rule order decides the final values.
Imports System.Math
Imports WeltaRia
Imports WeltaRia.Data
Imports WeltaRia.Messaging
Imports WeltaRia.Estimating
Imports WeltaRia.Ordering
Imports System.Data.SqlClient


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Expects m_lUnitPriceMods, lWinInfos and lGaInfos to hold at least iWindowCount entries, and
    ''' lWsInfos to hold at least iWindowsetCount entries, all matched by index. With iWindowCount
    ''' of zero the loop body never runs and no container is touched.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S125(ByVal iWindowCount As integer, ByVal iMullCount As integer, ByVal iWindowsetCount As integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' Single holders shared by every rule. dVal1 becomes the value written to the container,
        ' and dVal2 keeps the raw lookup result. The history entry can then show the amount
        ' applied as well as the outcome.
        dim dVal1 as Single
        dim dVal2 as Single
        ' Window Pricing

        Dim oGAInfo As GrilleAppInfo_PB7
        ' Running result of the rule being evaluated. Each of the seven rules reassigns it from
        ' scratch before testing, so a match in one rule never carries into the next.
        Dim bCondition As Boolean
        Dim oPriceModContainer As PriceModContainer
        Dim oWindowInfo As WindowInfo_PB7
        ' Declared outside the window loop and assigned only when a matching set is found, so it
        ' keeps its value from one window to the next.
        Dim oWSInfo As WindowSetInfo_PB7 = Nothing
        ' One pass per window. All rule results for a window are written only to the container
        ' that shares its index.
        For iWindowIndex As Integer = 0 To iWindowCount - 1
            ' This container receives every Set/GetPriceModValue call for the window and is also
            ' handed to each CustomCondition call. The custom checks therefore see the same unit
            ' that is being priced.
            oPriceModContainer = m_lUnitPriceMods(iWindowIndex)
            oWindowInfo = lWinInfos(iWindowIndex)
            oGAInfo = lGAInfos(iWindowIndex)

            ' Linear search for the first window set whose Windows collection holds this window
            ' object. Exit For stops at the first match, so if a window appeared in two sets the
            ' lower-indexed set is taken.
            For iWindowSetIndex As Integer = 0 To iWindowsetCount - 1
                If lWSInfos(iWindowSetIndex).windowSet.Windows.Contains(oWindowInfo.oWindow) Then
                    oWSInfo = lWSInfos(iWindowSetIndex)
                    Exit For
                End If
            Next

            ' Rule 1, first alternative: type pair 1/1, series 37, configuration 3, and not the
            ' Oversized nominal size. The three alternatives of this rule differ only in the
            ' iPType/iBasePType pair (1/1, 1/4, 64/1); the rest of each chain is the same.
            bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 1) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf = 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' The Insulated answer counts only while the glass question is visible, so a hidden
            ' answer cannot make this rule match.
            bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
            If bCondition Then
                ' A true CFNotSet_IsImpact means the flag has not been computed yet. The first
                ' rule that needs it calls CustomCondition once, stores the result in CF_IsImpact
                ' and clears the marker. Every later IsImpact test for this window then reads the
                ' stored value. Because the call sits behind bCondition, a window failing the
                ' plain field checks never triggers it.
                If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                ' This rule needs an impact unit, and the chain goes on to the loose-part flags
                ' only when the unit is one.
                bCondition = oWindowInfo.CF_IsImpact
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                ' Inverted test: a loose frame or sash rules the unit out, as do loose glass and a
                ' KVW pocket replacement in the next two steps.
                bCondition = Not oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseGlass Then oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseGlass = False
                bCondition = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                bCondition = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' If Not bCondition acts as OR: the second alternative is tried only when the first
            ' failed. Flags resolved while testing the first alternative are already cached, so
            ' rerunning the chain adds no CustomCondition calls for them.
            If Not bCondition Then
                ' Second alternative, identical except for type pair 1/4.
                bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 4) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf = 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                    bCondition = oWindowInfo.CF_IsImpact
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    bCondition = Not oWindowInfo.CF_IsLooseFrameOrSash
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseGlass = False
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative, type pair 64/1. After this block bCondition is true exactly when
            ' any of the three alternatives matched.
            If Not bCondition Then
                bCondition = (oWindowInfo.iPType = 64 AndAlso oWindowInfo.iBasePType = 1) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf = 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                    bCondition = oWindowInfo.CF_IsImpact
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    bCondition = Not oWindowInfo.CF_IsLooseFrameOrSash
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseGlass = False
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 1 action: DimensionalLookup is called on the containing unit with the named
            ' transom table and a final argument of 0.
            If bCondition Then
                'compound conditions

                dVal1 = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.Undefined, false, RoundFirst.Base, "WindquestTransomInsDeduct-Impact", 0)
                ' Here dVal2 equals dVal1 because the value is assigned, not added.
                dVal2 = dVal1

                ' Assignment, not accumulation: any earlier Insulated Glass Deduct value in the
                ' container is replaced. Rules 3 and 7 write the same key later in this pass, but
                ' both require a non-impact unit while this rule requires an impact one. A rule 1
                ' value is therefore never overwritten by them.
                oPriceModContainer.SetPriceModValue("Insulated Glass Deduct", dVal1)

                    ' History entry arguments: the key, the resulting value, the window index as
                    ' Single, three -1 arguments, the operator "=" matching the assignment above,
                    ' this rule's own numeric id, the raw lookup value and False. Each of the
                    ' seven rules passes a different id.
                    AddPricingHistory("Insulated Glass Deduct", dVal1, CSng(iWindowIndex), csng(-1), CType(-1, SubUnitTypes), CSng(-1), "=", 86294, dVal2, false)

            End If

            ' Rule 2 adds the same transom table value to Base Price. Its first three alternatives
            ' keep series 37, configuration 3 and the size test but drop the glass answer. They
            ' require impact, a loose frame and no KVW pocket replacement, over the same three
            ' type pairs as rule 1.
            bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 1) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf = 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bCondition Then
                If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                bCondition = oWindowInfo.CF_IsImpact
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseFrame Then oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrame = False
                ' Not inverted here: a loose frame is required, whereas in rule 1 a loose frame or
                ' sash excluded the unit.
                bCondition = oWindowInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                bCondition = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative of rule 2, pair 1/4, same flag chain.
            If Not bCondition Then
                bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 4) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf = 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                    bCondition = oWindowInfo.CF_IsImpact
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseFrame Then oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrame = False
                    bCondition = oWindowInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                bCondition = (oWindowInfo.iPType = 64 AndAlso oWindowInfo.iBasePType = 1) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf = 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                    bCondition = oWindowInfo.CF_IsImpact
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseFrame Then oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrame = False
                    bCondition = oWindowInfo.CF_IsLooseFrame
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Fourth to sixth alternatives: a visible No Glass answer, impact and no KVW pocket
            ' replacement, with no loose-frame requirement. These again cover pairs 1/1, 1/4 and
            ' 64/1.
            If Not bCondition Then
                bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 1) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf = 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' No Glass and Insulated are mutually exclusive answers, so a unit reaching these
                ' alternatives cannot also have matched rule 1.
                bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                    bCondition = oWindowInfo.CF_IsImpact
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 4) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf = 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                    bCondition = oWindowInfo.CF_IsImpact
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            If Not bCondition Then
                bCondition = (oWindowInfo.iPType = 64 AndAlso oWindowInfo.iBasePType = 1) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf = 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                    bCondition = oWindowInfo.CF_IsImpact
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 2 action looks up the same table as rule 1.
            If bCondition Then
                'compound conditions

                dVal1 = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.Undefined, false, RoundFirst.Base, "WindquestTransomInsDeduct-Impact", 0)
                dVal2 = dVal1

                ' Accumulates: the lookup value is added to whatever Base Price already holds. For
                ' example, with Base Price at 300 and a lookup of 25, the container ends up with
                ' 325.
                dVal1 += oPriceModContainer.GetPriceModValue("Base Price")
                oPriceModContainer.SetPriceModValue("Base Price", dVal1)
                    ' Logged with operator "+": dVal1 is the new total (325 in the example) and
                    ' dVal2 the amount added (25).
                    AddPricingHistory("Base Price", dVal1, CSng(iWindowIndex), csng(-1), CType(-1, SubUnitTypes), CSng(-1), "+", 86295, dVal2, false)

            End If

            ' Rule 3 has no type-pair or configuration test. It applies to any series 37 window of
            ' non-Oversized size with visible Insulated glass that is double hung and not impact.
            ' The unit must also have no loose frame or sash, no loose glass and no KVW pocket
            ' replacement.
            bCondition = (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
            If bCondition Then
                ' IsDoubleHung is first needed by this rule, so at the earliest it is computed and
                ' cached here.
                If oWindowInfo.CFNotSet_IsDoubleHung Then oWindowInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsDoubleHung = False
                bCondition = oWindowInfo.CF_IsDoubleHung
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                ' Inverted impact test: rules 3, 4 and 7 price non-impact units and rules 1 and 2
                ' impact units. The cached IsImpact therefore sends each window to only one of
                ' these groups.
                bCondition = Not oWindowInfo.CF_IsImpact
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                bCondition = Not oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseGlass Then oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseGlass = False
                bCondition = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                bCondition = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Rule 3 action: Insulated Glass Deduct is set from the double-hung non-impact table,
            ' replacing any earlier value. Rule 7 may still overwrite it if that rule also
            ' matches.
            If bCondition Then
                'compound conditions

                dVal1 = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.Undefined, false, RoundFirst.Base, "WindquestDHInsDeduct-NonImpact", 0)
                dVal2 = dVal1

                oPriceModContainer.SetPriceModValue("Insulated Glass Deduct", dVal1)

                    ' Logged with "=" because the container value was replaced.
                    AddPricingHistory("Insulated Glass Deduct", dVal1, CSng(iWindowIndex), csng(-1), CType(-1, SubUnitTypes), CSng(-1), "=", 86296, dVal2, false)

            End If

            ' Rule 4, first alternative: series 37, not Oversized, double hung, not impact, a
            ' loose frame and no KVW pocket replacement. The glass answer is not tested in this
            ' alternative.
            bCondition = (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bCondition Then
                If oWindowInfo.CFNotSet_IsDoubleHung Then oWindowInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsDoubleHung = False
                bCondition = oWindowInfo.CF_IsDoubleHung
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                bCondition = Not oWindowInfo.CF_IsImpact
            End If
            ' A loose frame is required here, while rule 3 excluded units with a loose frame or
            ' sash.
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseFrame Then oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrame = False
                bCondition = oWindowInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                bCondition = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative: visible Insulated glass, double hung and not impact, with a
            ' loose sash instead of a loose frame.
            If Not bCondition Then
                bCondition = (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsDoubleHung Then oWindowInfo.CF_IsDoubleHung = CustomCondition("IsDoubleHung", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsDoubleHung = False
                    bCondition = oWindowInfo.CF_IsDoubleHung
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                    bCondition = Not oWindowInfo.CF_IsImpact
                End If
                If bCondition Then
                    ' IsLooseSash is computed only here, and only for windows that reach this
                    ' step.
                    If oWindowInfo.CFNotSet_IsLooseSash Then oWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseSash = False
                    bCondition = oWindowInfo.CF_IsLooseSash
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 4 action adds the double-hung table value to Base Price and logs it with "+",
            ' following the same pattern as rule 2.
            If bCondition Then
                'compound conditions

                dVal1 = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.Undefined, false, RoundFirst.Base, "WindquestDHInsDeduct-NonImpact", 0)
                dVal2 = dVal1

                ' Read, add, write back: the existing Base Price plus the lookup value becomes the
                ' new Base Price.
                dVal1 += oPriceModContainer.GetPriceModValue("Base Price")
                oPriceModContainer.SetPriceModValue("Base Price", dVal1)
                    AddPricingHistory("Base Price", dVal1, CSng(iWindowIndex), csng(-1), CType(-1, SubUnitTypes), CSng(-1), "+", 86297, dVal2, false)

            End If

            ' Rule 5 targets series 32 with type pair 1/11 and no configuration test. It needs
            ' visible Insulated glass, no loose glass and no KVW pocket replacement. It checks
            ' neither impact nor loose frame or sash.
            bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 11) AndAlso (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseGlass Then oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseGlass = False
                bCondition = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                bCondition = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Rule 5 action: the Latitude table lookup passes RoundFirst.Hardware, whereas every
            ' Windquest lookup in this method passes RoundFirst.Base.
            If bCondition Then
                'compound conditions

                dVal1 = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.Undefined, false, RoundFirst.Hardware, "LatitudeDHSInsDeduct", 0)
                dVal2 = dVal1

                ' Sets the deduct. Rule 7 requires series 37, so it cannot overwrite this series
                ' 32 value.
                oPriceModContainer.SetPriceModValue("Insulated Glass Deduct", dVal1)

                    AddPricingHistory("Insulated Glass Deduct", dVal1, CSng(iWindowIndex), csng(-1), CType(-1, SubUnitTypes), CSng(-1), "=", 86298, dVal2, false)

            End If

            ' Rule 6, first alternative: series 32, pair 1/11, not Oversized, a loose frame and no
            ' KVW pocket replacement.
            bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 11) AndAlso (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseFrame Then oWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrame = False
                bCondition = oWindowInfo.CF_IsLooseFrame
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                bCondition = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative: the same unit type with a visible No Glass answer and no KVW
            ' pocket replacement, without a loose-frame test.
            If Not bCondition Then
                bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 11) AndAlso (oWindowInfo.iSeriesID = 32) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                ' The glass question must be visible for No Glass to count, the same visibility
                ' rule used for Insulated.
                bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "No Glass") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 6 action adds the Latitude table value to Base Price, logged with "+".
            If bCondition Then
                'compound conditions

                dVal1 = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.Undefined, false, RoundFirst.Hardware, "LatitudeDHSInsDeduct", 0)
                dVal2 = dVal1

                ' Same accumulate-then-store pattern as rules 2 and 4, so the result builds on
                ' whatever Base Price held before this rule.
                dVal1 += oPriceModContainer.GetPriceModValue("Base Price")
                oPriceModContainer.SetPriceModValue("Base Price", dVal1)
                    AddPricingHistory("Base Price", dVal1, CSng(iWindowIndex), csng(-1), CType(-1, SubUnitTypes), CSng(-1), "+", 86299, dVal2, false)

            End If

            ' Rule 7 covers series 37 units whose configuration is anything but 3, the opposite of
            ' rules 1 and 2. Type pairs 1/4, 1/11 and 1/9 are tried in turn. Each alternative
            ' needs visible Insulated glass, not impact, no loose frame or sash, no loose glass
            ' and no KVW pocket replacement.
            bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 4) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf <> 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
            If bCondition Then
                If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                bCondition = Not oWindowInfo.CF_IsImpact
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                bCondition = Not oWindowInfo.CF_IsLooseFrameOrSash
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_IsLooseGlass Then oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseGlass = False
                bCondition = Not oWindowInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                bCondition = Not oWindowInfo.CF_KVWPocketReplacement
            End If
            ' Second alternative, pair 1/11; the series stays 37, so this does not overlap rule 5.
            If Not bCondition Then
                bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 11) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf <> 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                    bCondition = Not oWindowInfo.CF_IsImpact
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    bCondition = Not oWindowInfo.CF_IsLooseFrameOrSash
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseGlass = False
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Third alternative, pair 1/9, with the same flag chain.
            If Not bCondition Then
                bCondition = (oWindowInfo.iPType = 1 AndAlso oWindowInfo.iBasePType = 9) AndAlso (oWindowInfo.iSeriesID = 37) AndAlso (oWindowInfo.iPConf <> 3) AndAlso (oWindowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = bCondition AndAlso ((oWindowInfo.QV23_Glass_GlassAnswer = "Insulated") AndAlso (IsVisible(oWindowInfo.Q23_Glass_Glass)))
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsImpact Then oWindowInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsImpact = False
                    bCondition = Not oWindowInfo.CF_IsImpact
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseFrameOrSash Then oWindowInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseFrameOrSash = False
                    bCondition = Not oWindowInfo.CF_IsLooseFrameOrSash
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_IsLooseGlass Then oWindowInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_IsLooseGlass = False
                    bCondition = Not oWindowInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWindowInfo.CFNotSet_KVWPocketReplacement Then oWindowInfo.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID)) : oWindowInfo.CFNotSet_KVWPocketReplacement = False
                    bCondition = Not oWindowInfo.CF_KVWPocketReplacement
                End If
            End If
            ' Rule 7 action sets Insulated Glass Deduct from the studio non-impact table. As the
            ' last deduct rule, its value stands for a double-hung window that also matched rule
            ' 3.
            If bCondition Then
                'compound conditions

                dVal1 = DimensionalLookup(oPriceModContainer.ContainingUnit, Nothing, DimensionSets.Undefined, false, RoundFirst.Base, "WindquestStudioInsDeduct-NonImpact", 0)
                dVal2 = dVal1

                oPriceModContainer.SetPriceModValue("Insulated Glass Deduct", dVal1)

                    ' Logged with "=" as an assignment, like rules 1, 3 and 5.
                    AddPricingHistory("Insulated Glass Deduct", dVal1, CSng(iWindowIndex), csng(-1), CType(-1, SubUnitTypes), CSng(-1), "=", 86300, dVal2, false)

            End If
        Next
    End Sub

End Class
