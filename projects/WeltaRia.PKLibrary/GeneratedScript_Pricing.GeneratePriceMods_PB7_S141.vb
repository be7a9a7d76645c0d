' For each window, this code takes that window's price-mod container from m_lUnitPriceMods and its
' WindowInfo_PB7 entry, then runs a fixed sequence of rules that change the container in place.
' Most rules apply to series 37 new-construction units with a visible Beige exterior colour
' answer. They look up a size-keyed amount by part name through DataAccess.LookupPricingAttr and
' add it to the running "Base Price" mod. The last rules set "Beige Vinyl" to zero for loose glass
' or part kits, and copy the temporary base price into "Interior Laminate" for series 32 units
' with an interior laminate finish. Each change is written to the pricing history with a constant
' that is different for each rule. Custom conditions are computed at most once per window through
' the CFNotSet_ flags, and every later rule for that window reuses the result.
Imports WeltaRia.CoreObjects.PartDB
Imports WeltaRia.CoreObjects.Shared
Imports System.Math

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' The window index is used on lWinInfos, lGaInfos and m_lUnitPriceMods alike, so each must
    ''' hold at least iWindowCount entries, and entries with the same index must describe the same
    ''' window. lWsInfos must hold at least iWindowsetCount entries. A window count of zero returns
    ''' without touching anything.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S141(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As GeneratedScript_Pricing.WrapInfo_PB7, ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)
        ' Holds the value written to the current mod. In the "+" rules it is the new running Base
        ' Price total after the looked-up amount is added. In the "=" rules it is the value
        ' assigned outright. It is Single, so amounts carry single precision.
        Dim dMPW As Single
        ' Holds this rule's own contribution: the raw looked-up amount before it is added in the
        ' "+" rules, or the assigned value in the "=" rules. AddPricingHistory receives it next to
        ' the resulting total, so the history shows both the increment and the sum.
        Dim dFR As Single
        ' Declared outside the window loop. When no window set contains the current window, it
        ' keeps the set found for an earlier window, or Nothing if no earlier window matched.
        Dim wsInfo As WindowSetInfo_PB7 = Nothing
        Dim iWinIndex As Integer = 0
        For iWinIndex = 0 To iWindowCount - 1
            ' CType throws InvalidCastException if the element at this index is not a
            ' PriceModContainer. Every rule below reads and writes this container, so all mods for
            ' the window collect on one object.
            Dim oMod As PriceModContainer = CType(Me.m_lUnitPriceMods(iWinIndex), NonCS_Pricing.PriceModContainer)
            Dim winInfo As GeneratedScript_Pricing.WindowInfo_PB7 = lWinInfos(iWinIndex)
            Dim gaInfo As GeneratedScript_Pricing.GrilleAppInfo_PB7 = lGaInfos(iWinIndex)
            Dim iWinsetIndex As Integer
            ' Linear search over the window sets. The first set whose Windows collection contains
            ' this window wins, and Exit For stops the scan, so a window listed in two sets is
            ' matched to the lower index.
            For iWinsetIndex = 0 To iWindowsetCount - 1
                If (lWsInfos(iWinsetIndex).windowSet.Windows.Contains(winInfo.oWindow)) Then
                    wsInfo = lWsInfos(iWinsetIndex)
                    Exit For
                End If
            Next
            Dim bCond As Boolean
            ' Impact DH-SH-SL rule, double-hung alternative. AndAlso short-circuits, so IsVisible
            ' and the later checks run only when the cheaper type and series tests pass. In this
            ' rule and its two alternatives, impact is judged from the question 26 answer not
            ' being "Non-Impact". The IsImpact custom condition that the later rules use plays no
            ' part here.
            bCond = winInfo.iPType = ProductTypes.DoubleHungWindow AndAlso winInfo.iSeriesID = 37 AndAlso Not (winInfo.QV26_Performance_PerformanceAnswer = "Non-Impact") AndAlso Me.IsVisible(winInfo.Q26_Performance_Performance)
            bCond = bCond AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            ' A size answer of Nothing compares equal to an empty string in VB, not to
            ' "Oversized". An unanswered size therefore passes this exclusion, and is still used
            ' as the lookup key further down.
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            ' Both the exact answer "Beige" and a visible question are required. A hidden question
            ' with a stale "Beige" answer does not qualify.
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                ' Lazy cache: the custom condition is evaluated only the first time a rule needs
                ' it for this window. Clearing the CFNotSet_ flag makes every later rule reuse the
                ' stored CF_ value instead of calling CustomCondition again. Every custom
                ' condition below uses the same pattern.
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    ' A new parameter object is built from this window's container and the current
                    ' price book on each evaluation. The result therefore belongs to this window
                    ' and price book.
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' bCond is replaced by the condition result. The rule passes only when all the
                ' property tests held and the loose-frame-or-sash condition is true.
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Single-hung alternative, tried only when the double-hung test failed, so the three
            ' alternatives act as an OR. At most one Impact DH-SH-SL amount is added per window,
            ' even though the alternatives differ only in product type.
            If Not (bCond) Then
                bCond = winInfo.iPType = ProductTypes.SingleHungWindow AndAlso winInfo.iSeriesID = 37 AndAlso Not (winInfo.QV26_Performance_PerformanceAnswer = "Non-Impact") AndAlso Me.IsVisible(winInfo.Q26_Performance_Performance)
                bCond = bCond AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
                bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    ' If the double-hung alternative already evaluated the condition, the flag is
                    ' cleared and the cached value is read without a second CustomCondition call.
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCond = winInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Sliding-window alternative. It has the same tests as the two before it, with only
            ' the product type changed.
            If Not (bCond) Then
                bCond = winInfo.iPType = ProductTypes.SlidingWindow AndAlso winInfo.iSeriesID = 37 AndAlso Not (winInfo.QV26_Performance_PerformanceAnswer = "Non-Impact") AndAlso Me.IsVisible(winInfo.Q26_Performance_Performance)
                bCond = bCond AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
                bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCond = winInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Reached when any of the three alternatives passed. Example: a lookup of 25 with an
            ' existing Base Price of 300 gives dFR = 25 and dMPW = 325. The container then holds
            ' 325, and the history records 325 with an increment of 25.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                ' CStr on an enum value yields the underlying numeric value as text, so the lookup
                ' row is chosen by product type as well as size. Double-hung, single-hung and
                ' sliding units can therefore get different amounts from the same part name.
                Dim matlCond1 As String = CStr(winInfo.iPType)
                Dim strPart As String = "Beige Vinyl Add - Windquest Impact DH-SH-SL"
                ' The part name, the "0" argument, the nominal size answer, the type text and the
                ' price book ID together select the amount. The result is converted with CSng
                ' before use.
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                ' Adds to whatever Base Price already holds, including earlier rules in this
                ' method. Amounts from several matching rules therefore accumulate rather than
                ' replace each other.
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                ' The "+" marks this entry as an addition. The constant identifies this rule and
                ' differs in each block. The window index is the only position passed, with -1 in
                ' the other three position arguments.
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86459, dFR, False)
            End If
            ' Impact DHS rule, first alternative: a casement-typed unit on a single-hung base,
            ' standard shape and not fixed picture. Impact here comes from the IsImpact custom
            ' condition, evaluated only after all property tests pass.
            bCond = winInfo.iPType = ProductTypes.CasementWindow AndAlso winInfo.iBasePType = ProductTypes.SingleHungWindow AndAlso winInfo.iShape = WindowTypes.StandardWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf <> ProductConfigurations.FixedPicture AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                ' IsImpact is cached on the window info and shared with the non-impact rules
                ' further down. Those rules negate the same cached value, so for any window the
                ' impact and non-impact variants of a rule cannot both pass.
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bCond = winInfo.CF_IsImpact
            End If
            ' Second stage of the same rule. It runs only if bCond survived the impact check. A
            ' false result from IsImpact skips the loose-frame-or-sash evaluation entirely.
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Alternative on a double-hung base. Both the impact and the loose-frame-or-sash
            ' results come from the cache if the single-hung alternative already computed them.
            If Not (bCond) Then
                bCond = winInfo.iPType = ProductTypes.CasementWindow AndAlso winInfo.iBasePType = ProductTypes.DoubleHungWindow AndAlso winInfo.iShape = WindowTypes.StandardWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf <> ProductConfigurations.FixedPicture AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
                bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bCond = winInfo.CF_IsImpact
                End If
                If bCond Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCond = winInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Unlike the DH-SH-SL block, this lookup passes no product type text. It is keyed only
            ' by part name, size and price book.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = String.Empty
                Dim strPart As String = "Beige Vinyl Add - Windquest Impact DHS"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86460, dFR, False)
            End If
            ' Non-impact DH-SH-SL rule, double-hung alternative. It drops the question 26 test
            ' that the impact version uses, and instead requires the IsImpact custom condition to
            ' be false.
            bCond = winInfo.iPType = ProductTypes.DoubleHungWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                ' Negating the cached IsImpact result makes this rule the complement of the
                ' casement impact rules above.
                bCond = Not winInfo.CF_IsImpact
            End If
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Single-hung alternative, reached only if the double-hung alternative failed at any
            ' stage, including a true IsImpact or a false loose-frame-or-sash result.
            If Not (bCond) Then
                bCond = winInfo.iPType = ProductTypes.SingleHungWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
                bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bCond = Not winInfo.CF_IsImpact
                End If
                If bCond Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCond = winInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Sliding-window alternative, with the same stages as the two before it.
            If Not (bCond) Then
                bCond = winInfo.iPType = ProductTypes.SlidingWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
                bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bCond = Not winInfo.CF_IsImpact
                End If
                If bCond Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCond = winInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Same accumulation as the impact DH-SH-SL block, under a different part name. The
            ' product type text again splits the lookup by double-hung, single-hung or sliding.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = CStr(winInfo.iPType)
                Dim strPart As String = "Beige Vinyl Add - Windquest Non Impact DH-SH-SL"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86461, dFR, False)
            End If
            ' Non-impact DHS-SHS rule. It has the same casement-on-single-hung property tests as
            ' the impact DHS rule, but requires IsImpact to be false. The cached result from the
            ' earlier rule is reused.
            bCond = winInfo.iPType = ProductTypes.CasementWindow AndAlso winInfo.iBasePType = ProductTypes.SingleHungWindow AndAlso winInfo.iShape = WindowTypes.StandardWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf <> ProductConfigurations.FixedPicture AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bCond = Not winInfo.CF_IsImpact
            End If
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Alternative on a double-hung base. It passes only if the single-hung alternative
            ' failed, which for a unit on a double-hung base it does at the base-type test.
            If Not (bCond) Then
                bCond = winInfo.iPType = ProductTypes.CasementWindow AndAlso winInfo.iBasePType = ProductTypes.DoubleHungWindow AndAlso winInfo.iShape = WindowTypes.StandardWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf <> ProductConfigurations.FixedPicture AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
                bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bCond = Not winInfo.CF_IsImpact
                End If
                If bCond Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCond = winInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Adds the non-impact DHS-SHS amount to the running Base Price. No product type is
            ' passed to the lookup, so both base types read the same row for a given size.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = String.Empty
                Dim strPart As String = "Beige Vinyl Add - Windquest Non Impact DHS-SHS"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86462, dFR, False)
            End If
            ' Impact Transom rule, first of three alternatives, all restricted to fixed-picture
            ' configuration. This one matches a casement-typed unit on a fixed base.
            bCond = winInfo.iPType = ProductTypes.CasementWindow AndAlso winInfo.iBasePType = ProductTypes.FixedWindow AndAlso winInfo.iShape = WindowTypes.StandardWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.FixedPicture AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bCond = winInfo.CF_IsImpact
            End If
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Alternative for a transom-typed unit on a casement base. It has the same impact and
            ' loose-frame-or-sash stages.
            If Not (bCond) Then
                bCond = winInfo.iPType = ProductTypes.TransomWindow AndAlso winInfo.iBasePType = ProductTypes.CasementWindow AndAlso winInfo.iShape = WindowTypes.StandardWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.FixedPicture AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
                bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bCond = winInfo.CF_IsImpact
                End If
                If bCond Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCond = winInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Alternative for a casement-typed unit on a casement base, the last way into the
            ' Impact Transom amount.
            If Not (bCond) Then
                bCond = winInfo.iPType = ProductTypes.CasementWindow AndAlso winInfo.iBasePType = ProductTypes.CasementWindow AndAlso winInfo.iShape = WindowTypes.StandardWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.FixedPicture AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
                bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bCond = winInfo.CF_IsImpact
                End If
                If bCond Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCond = winInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Adds the Impact Transom amount once, however many of the three alternatives would
            ' have matched.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = String.Empty
                Dim strPart As String = "Beige Vinyl Add - Windquest Impact Transom"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86463, dFR, False)
            End If
            ' Non-impact Transom rule. It has the same three fixed-picture alternatives as the
            ' impact rule, with the cached IsImpact negated in each.
            bCond = winInfo.iPType = ProductTypes.CasementWindow AndAlso winInfo.iBasePType = ProductTypes.FixedWindow AndAlso winInfo.iShape = WindowTypes.StandardWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.FixedPicture AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bCond = Not winInfo.CF_IsImpact
            End If
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Transom-on-casement alternative of the non-impact rule.
            If Not (bCond) Then
                bCond = winInfo.iPType = ProductTypes.TransomWindow AndAlso winInfo.iBasePType = ProductTypes.CasementWindow AndAlso winInfo.iShape = WindowTypes.StandardWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.FixedPicture AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
                bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bCond = Not winInfo.CF_IsImpact
                End If
                If bCond Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCond = winInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Casement-on-casement alternative of the non-impact rule.
            If Not (bCond) Then
                bCond = winInfo.iPType = ProductTypes.CasementWindow AndAlso winInfo.iBasePType = ProductTypes.CasementWindow AndAlso winInfo.iShape = WindowTypes.StandardWindow AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.FixedPicture AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
                bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
                bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    If winInfo.CFNotSet_IsImpact Then
                        winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsImpact = False
                    End If
                    bCond = Not winInfo.CF_IsImpact
                End If
                If bCond Then
                    If winInfo.CFNotSet_IsLooseFrameOrSash Then
                        winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bCond = winInfo.CF_IsLooseFrameOrSash
                End If
            End If
            ' Adds the non-impact Transom amount to Base Price, keyed by size with no product
            ' type.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = String.Empty
                Dim strPart As String = "Beige Vinyl Add - Windquest Non Impact Transom"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86464, dFR, False)
            End If
            ' Impact Radius rule. No product type or shape is tested; it relies on the bIsRadius
            ' flag and fixed-picture configuration. Three custom conditions are chained (impact,
            ' standard round top, loose frame or sash), each evaluated only if the one before it
            ' passed.
            bCond = winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.FixedPicture AndAlso winInfo.bIsRadius AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bCond = winInfo.CF_IsImpact
            End If
            ' IsStandardRoundTop is cached like the others, so the non-impact radius rule below
            ' reuses this result.
            If bCond Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCond = winInfo.CF_IsStandardRoundTop
            End If
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Adds the Impact Radius amount to the running Base Price.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = String.Empty
                Dim strPart As String = "Beige Vinyl Add - Windquest Impact Radius"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86465, dFR, False)
            End If
            ' Non-impact Radius rule, the mirror of the impact rule, with IsImpact negated.
            bCond = winInfo.iSeriesID = 37 AndAlso winInfo.iPConf = ProductConfigurations.FixedPicture AndAlso winInfo.bIsRadius AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bCond = Not winInfo.CF_IsImpact
            End If
            If bCond Then
                If winInfo.CFNotSet_IsStandardRoundTop Then
                    winInfo.CF_IsStandardRoundTop = Me.CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsStandardRoundTop = False
                End If
                bCond = winInfo.CF_IsStandardRoundTop
            End If
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Adds the non-impact Radius amount to the running Base Price.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = String.Empty
                Dim strPart As String = "Beige Vinyl Add - Windquest Non Impact Radius"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86466, dFR, False)
            End If
            ' Non-impact Specialty rule. It matches on product type Specialty alone, with no
            ' shape, base type or configuration test. It comes before the impact Specialty rule,
            ' which is the reverse of the order used for the other pairs.
            bCond = winInfo.iPType = ProductTypes.Specialty AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bCond = Not winInfo.CF_IsImpact
            End If
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Adds the non-impact Specialty amount to the running Base Price.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = String.Empty
                Dim strPart As String = "Beige Vinyl Add - Windquest Non Impact SP"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86467, dFR, False)
            End If
            ' Impact Specialty rule, the complement of the rule above through the shared IsImpact
            ' result.
            bCond = winInfo.iPType = ProductTypes.Specialty AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bCond = winInfo.CF_IsImpact
            End If
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Adds the Impact Specialty amount to the running Base Price.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = String.Empty
                Dim strPart As String = "Beige Vinyl Add - Windquest Impact SP"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86468, dFR, False)
            End If
            ' Impact Octagon rule, selected by shape only, with no product type test. A unit that
            ' also meets the Specialty or Radius tests can match both rules and receive both
            ' amounts.
            bCond = winInfo.iShape = WindowTypes.Octagon AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bCond = winInfo.CF_IsImpact
            End If
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Adds the Impact Octagon amount to the running Base Price.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = String.Empty
                Dim strPart As String = "Beige Vinyl Add - Windquest Impact Octagon"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86469, dFR, False)
            End If
            ' Non-impact Octagon rule, with IsImpact negated.
            bCond = winInfo.iShape = WindowTypes.Octagon AndAlso winInfo.iSeriesID = 37 AndAlso winInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso Me.IsVisible(winInfo.Q35_Unit_Model)
            bCond = bCond AndAlso Not (winInfo.QV17_Unit_NominalSizeAnswer = "Oversized")
            bCond = bCond AndAlso winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                If winInfo.CFNotSet_IsImpact Then
                    winInfo.CF_IsImpact = Me.CustomCondition("IsImpact", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsImpact = False
                End If
                bCond = Not winInfo.CF_IsImpact
            End If
            If bCond Then
                If winInfo.CFNotSet_IsLooseFrameOrSash Then
                    winInfo.CF_IsLooseFrameOrSash = Me.CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseFrameOrSash = False
                End If
                bCond = winInfo.CF_IsLooseFrameOrSash
            End If
            ' Adds the non-impact Octagon amount to the running Base Price.
            If bCond Then
                Dim size As String = winInfo.QV17_Unit_NominalSizeAnswer
                Dim matlCond1 As String = String.Empty
                Dim strPart As String = "Beige Vinyl Add - Windquest Non Impact Octagon"
                dMPW = CSng(Me.DataAccess.LookupPricingAttr(strPart, "0", size, matlCond1, Me.m_iPriceBookID))
                dFR = dMPW
                dMPW += oMod.GetPriceModValue("Base Price")
                oMod.SetPriceModValue("Base Price", dMPW)
                Me.AddPricingHistory("Base Price", dMPW, iWinIndex, -1, -1, -1, "+", 86470, dFR, False)
            End If
            ' Beige vinyl reset. Only the visible Beige exterior answer is required, with no
            ' series, model or size test. It therefore applies to any series, not just series 37.
            bCond = winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
            If bCond Then
                ' IsLooseGlass is evaluated only for units with a visible Beige answer, and is
                ' cached like the other conditions.
                If winInfo.CFNotSet_IsLooseGlass Then
                    winInfo.CF_IsLooseGlass = Me.CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsLooseGlass = False
                End If
                bCond = winInfo.CF_IsLooseGlass
            End If
            ' Alternative for component part kits, tried only when the loose-glass test failed.
            ' Either condition is enough for the reset.
            If Not (bCond) Then
                bCond = winInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso Me.IsVisible(winInfo.Q74_SpeciesFinishColor_ExteriorColor)
                If bCond Then
                    If winInfo.CFNotSet_IsComponentPartKit Then
                        winInfo.CF_IsComponentPartKit = Me.CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                        winInfo.CFNotSet_IsComponentPartKit = False
                    End If
                    bCond = winInfo.CF_IsComponentPartKit
                End If
            End If
            ' An "=" rule: the value is assigned, not added. dFR equals dMPW, so the history entry
            ' shows zero as both total and contribution.
            If bCond Then
                dMPW = 0
                dFR = dMPW
                ' Overwrites the separate "Beige Vinyl" mod with zero. The Beige amounts added to
                ' "Base Price" earlier in this pass are left as they are.
                oMod.SetPriceModValue("Beige Vinyl", dMPW)
                Me.AddPricingHistory("Beige Vinyl", dMPW, iWinIndex, -1, -1, -1, "=", 86471, dFR, False)
            End If
            ' Interior laminate rule for series 32. A visible "Interior Laminate" answer is
            ' required. The three custom conditions that follow must all be false, and each is
            ' evaluated only if the one before it left bCond true.
            bCond = winInfo.iSeriesID = 32 AndAlso winInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso Me.IsVisible(winInfo.Q245_SpeciesFinishColor_InteriorFinish)
            If bCond Then
                If winInfo.CFNotSet_IsDoubleHungBay Then
                    winInfo.CF_IsDoubleHungBay = Me.CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsDoubleHungBay = False
                End If
                bCond = Not winInfo.CF_IsDoubleHungBay
            End If
            If bCond Then
                ' The result of this condition is stored in CF_KVWPocketReplacement, and the flag
                ' for this window is cleared in the same way as for the other conditions.
                If winInfo.CFNotSet_KVWPocketReplacement Then
                    winInfo.CF_KVWPocketReplacement = Me.CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_KVWPocketReplacement = False
                End If
                bCond = Not winInfo.CF_KVWPocketReplacement
            End If
            If bCond Then
                ' IsOversizedVinylDH is the last exclusion. If it is true, this rule leaves
                ' "Interior Laminate" untouched, although the sliding-door rule below may still
                ' set it.
                If winInfo.CFNotSet_IsOversizedVinylDH Then
                    winInfo.CF_IsOversizedVinylDH = Me.CustomCondition("IsOversizedVinylDH", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsOversizedVinylDH = False
                End If
                bCond = Not winInfo.CF_IsOversizedVinylDH
            End If
            If bCond Then
                ' Reads the value currently stored under this key, so anything that writes it must
                ' run before this method. The backslash is literal in a VB string, so the key must
                ' match that text exactly.
                dMPW = oMod.GetPriceModValue("Temp Base Price w\o Special Charges")
                dFR = dMPW
                ' Assigns the temporary base price to "Interior Laminate". Example: a stored value
                ' of 400 makes Interior Laminate 400, and the history records 400 as both total
                ' and contribution.
                oMod.SetPriceModValue("Interior Laminate", dMPW)
                Me.AddPricingHistory("Interior Laminate", dMPW, iWinIndex, -1, -1, -1, "=", 86476, dFR, False)
            End If
            ' A separate rule, not an alternative branch. bCond is recomputed from scratch, so a
            ' window can pass both this rule and the one above.
            bCond = winInfo.iSeriesID = 32 AndAlso winInfo.QV245_SpeciesFinishColor_InteriorFinishAnswer = "Interior Laminate" AndAlso Me.IsVisible(winInfo.Q245_SpeciesFinishColor_InteriorFinish)
            If bCond Then
                If winInfo.CFNotSet_IsSlidingDoor Then
                    winInfo.CF_IsSlidingDoor = Me.CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oMod, Me.m_iPriceBookID))
                    winInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' Unlike the rule above, a true IsSlidingDoor result is required here. No bay,
                ' pocket-replacement or oversize exclusions are applied.
                bCond = winInfo.CF_IsSlidingDoor
            End If
            ' If both interior laminate rules pass, the mod is set twice to the same value, and
            ' two history entries with different rule constants are written.
            If bCond Then
                dMPW = oMod.GetPriceModValue("Temp Base Price w\o Special Charges")
                dFR = dMPW
                oMod.SetPriceModValue("Interior Laminate", dMPW)
                Me.AddPricingHistory("Interior Laminate", dMPW, iWinIndex, -1, -1, -1, "=", 86477, dFR, False)
            End If
        Next iWinIndex
    End Sub


End Class
