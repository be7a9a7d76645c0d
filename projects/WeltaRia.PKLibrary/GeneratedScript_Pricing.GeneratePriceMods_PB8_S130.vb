' For every window unit, this code walks a fixed sequence of pricing rules. When a rule's
' conditions hold, it looks up a width-driven amount in a named dimensional table and applies it
' to that unit's price mod container. Each rule first tests plain window properties: series 32,
' radius or octagon shape, not "Oversized", the glass answer and question visibility. Only after
' those pass does it test named custom conditions, whose results are memoized on the
' WindowInfo_PB8 through paired CF_ and CFNotSet_ fields. This means each custom condition is
' evaluated at most once per window. Apart from the first rule, which only adds to "Base Price",
' the rules come in pairs that share a lookup table: one assigns "Insulated Glass Deduct" and the
' next adds the same looked-up amount onto "Base Price". Every applied change is written to
' pricing history with the window index, an operator string and a per-rule numeric identifier.
Imports ZALDETIA.DataObject
Imports WeltaRia
Imports WeltaRia.Data
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Environment
Imports WeltaRia.PKLibrary.PricingRoundUpType

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Expects m_lUnitPriceMods, lWinInfos and lGaInfos to hold at least iWindowCount entries in
    ''' matching order, and lWsInfos at least iWindowsetCount; with an iWindowCount of zero nothing
    ''' is changed. Rules run in a fixed order per window. Where two assigning rules both pass for
    ''' one window, the later one's "Insulated Glass Deduct" value is the one kept, while every
    ''' passing "Base Price" rule accumulates.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S130(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' The price mod container for the current window; every read and write of "Base Price" and
        ' "Insulated Glass Deduct" goes through it, and it is also handed to each CustomCondition
        ' call.
        Dim oMod As PriceModContainer

        Dim oWin As WindowInfo_PB8
        Dim oWs As WindowSetInfo_PB8 = Nothing
        ' Carries the pass/fail state of the rule being evaluated; it is reassigned at the start
        ' of every rule, so no result carries from one rule to the next except through the
        ' memoized CF_ fields on the window.
        Dim bDone As Boolean

        Dim fTmp As Single
        Dim oGaInfo As GrilleAppInfo_PB8
        ' Keeps the raw looked-up amount so history can record it separately from fTmp, which for
        ' "Base Price" rules becomes the new running total.
        Dim fGaInfo As Single

        For iCount2 As Integer = 0 To iWindowCount - 1
            ' Indexing by iCount2 ties price mod container n to window n; if the list is shorter
            ' than iWindowCount the indexer throws.
            oMod = CType(m_lUnitPriceMods, List(Of PriceModContainer))(iCount2)
            oWin = lWinInfos(iCount2)
            oGaInfo = lGaInfos(iCount2)

            ' Finds the first window set whose Windows collection contains this window; the search
            ' stops at the first match.
            For iCount3 As Integer = 0 To iWindowsetCount - 1
                ' ArrayList.Contains compares with Equals, so the window object held by the set
                ' must match oWin.oWindow under that comparison for the set to be found.
                If CType(lWsInfos(iCount3).windowSet.Windows, ArrayList).Contains(oWin.oWindow) Then
                    oWs = lWsInfos(iCount3)
                    Exit For
                End If
            Next

            ' First rule ("Base Price" via "LatitudeSHTRadiusInsDeduct"). It requires series 32,
            ' radius, not oversized and a visible nominal-size question, then loose frame true,
            ' single hung transom true and pocket replacement false. Because AndAlso
            ' short-circuits, a failing plain test means no custom condition is evaluated at all.
            bDone = oWin.iSeriesID = 32 AndAlso oWin.bIsRadius AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso IsVisible(oWin.Q17_Unit_NominalSize)
            If bDone Then
                ' Memo pattern used throughout: while CFNotSet_ is True the CF_ value is treated
                ' as unknown. Once CustomCondition has run, its result is stored in CF_ and the
                ' flag cleared, so later rules in this method read the stored value instead of
                ' calling again.
                If oWin.CFNotSet_IsLooseFrame Then
                    oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrame = False
                End If
                bDone = oWin.CF_IsLooseFrame
            End If
            If bDone Then
                If oWin.CFNotSet_IsSingleHungTransom Then
                    oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsSingleHungTransom = False
                End If
                bDone = oWin.CF_IsSingleHungTransom
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                ' Pocket replacement is a negated test: a True result blocks the rule.
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            ' Fallback taken whenever the primary chain failed at any step. A "No Glass" window
            ' that is a single hung transom and not a pocket replacement also qualifies, with no
            ' loose-frame requirement, so the rule applies when either chain passes.
            If Not bDone Then
                ' The plain tests must be recomputed here because bDone is False at this point
                ' whichever step failed.
                bDone = oWin.iSeriesID = 32 AndAlso oWin.bIsRadius AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized" AndAlso IsVisible(oWin.Q17_Unit_NominalSize)
                bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWin.Q23_Glass_Glass)
                If bDone Then
                    ' If the primary chain already reached this condition, the memo makes this a
                    ' plain read of CF_IsSingleHungTransom.
                    If oWin.CFNotSet_IsSingleHungTransom Then
                        oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bDone = oWin.CF_IsSingleHungTransom
                End If
                If bDone Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDone = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            ' Worked example: if the lookup returns 25 and "Base Price" is 300, fTmp ends at 325.
            ' "Base Price" is then set to 325, and history records 325 as the value and 25 as the
            ' applied amount, with operator "+".
            If bDone Then
                ' The lookup is keyed on window width with RoundFirst.No, using the named table;
                ' every rule in this method passes the same remaining arguments and differs only
                ' in the table name.
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeSHTRadiusInsDeduct", 0)
                fGaInfo = fTmp
                fTmp += (oMod.GetPriceModValue("Base Price"))
                oMod.SetPriceModValue("Base Price", fTmp)
                AddPricingHistory("Base Price", fTmp, iCount2, -1, SubUnitTypes.None, -1, "+", 87582, fGaInfo, False)
            End If

            ' Second rule (deduct via "LatitudeXDTRadiusInsDeduct"). Unlike the first rule,
            ' nominal-size visibility is not required. Only insulated glass with a visible glass
            ' question qualifies, followed by not loose glass, swinging door transom and not
            ' pocket replacement.
            bDone = oWin.iSeriesID = 32 AndAlso oWin.bIsRadius AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass)
            If bDone Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                ' Loose glass blocks the rule.
                bDone = Not oWin.CF_IsLooseGlass
            End If
            If bDone Then
                If oWin.CFNotSet_IsSwingingDoorTransom Then
                    oWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsSwingingDoorTransom = False
                End If
                ' The swinging door transom check runs only after the loose-glass test passes, so
                ' a loose-glass window never triggers this evaluation here.
                bDone = oWin.CF_IsSwingingDoorTransom
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            If bDone Then
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeXDTRadiusInsDeduct", 0)
                fGaInfo = fTmp
                ' This is an assignment, not an addition: any earlier "Insulated Glass Deduct"
                ' value on this container is replaced, which history marks with "=".
                oMod.SetPriceModValue("Insulated Glass Deduct", fTmp)
                AddPricingHistory("Insulated Glass Deduct", fTmp, iCount2, -1, SubUnitTypes.None, -1, "=", 87583, fGaInfo, False)
            End If

            ' Third rule, the "Base Price" counterpart of the previous one, using the same table.
            ' Its primary chain requires loose frame, swinging door transom and no pocket
            ' replacement, with any glass answer.
            bDone = oWin.iSeriesID = 32 AndAlso oWin.bIsRadius AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bDone Then
                If oWin.CFNotSet_IsLooseFrame Then
                    oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrame = False
                End If
                bDone = oWin.CF_IsLooseFrame
            End If
            If bDone Then
                If oWin.CFNotSet_IsSwingingDoorTransom Then
                    oWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsSwingingDoorTransom = False
                End If
                bDone = oWin.CF_IsSwingingDoorTransom
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            ' Fallback for windows that failed the loose-frame chain: "No Glass" with a visible
            ' glass question, swinging door transom and no pocket replacement.
            If Not bDone Then
                bDone = oWin.iSeriesID = 32 AndAlso oWin.bIsRadius AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWin.Q23_Glass_Glass)
                If bDone Then
                    If oWin.CFNotSet_IsSwingingDoorTransom Then
                        oWin.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bDone = oWin.CF_IsSwingingDoorTransom
                End If
                If bDone Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDone = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            ' Adds to whatever "Base Price" holds now, which may already include amounts added by
            ' earlier rules for this window.
            If bDone Then
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeXDTRadiusInsDeduct", 0)
                fGaInfo = fTmp
                fTmp += (oMod.GetPriceModValue("Base Price"))
                oMod.SetPriceModValue("Base Price", fTmp)
                AddPricingHistory("Base Price", fTmp, iCount2, -1, SubUnitTypes.None, -1, "+", 87584, fGaInfo, False)
            End If

            ' Octagon rules replace the radius test with iShape = WindowTypes.Oct. This one
            ' assigns the deduct from "LatitudeDHGEOInsDeduct" for insulated, visible glass that
            ' is a double hung transom, not loose glass and not a pocket replacement.
            bDone = oWin.iShape = WindowTypes.Oct AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass)
            If bDone Then
                If oWin.CFNotSet_IsDoubleHungTransom Then
                    oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsDoubleHungTransom = False
                End If
                bDone = oWin.CF_IsDoubleHungTransom
            End If
            If bDone Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bDone = Not oWin.CF_IsLooseGlass
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            If bDone Then
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeDHGEOInsDeduct", 0)
                fGaInfo = fTmp
                oMod.SetPriceModValue("Insulated Glass Deduct", fTmp)
                AddPricingHistory("Insulated Glass Deduct", fTmp, iCount2, -1, SubUnitTypes.None, -1, "=", 87585, fGaInfo, False)
            End If

            ' "Base Price" counterpart: double hung transom, loose frame and no pocket
            ' replacement. Here the transom condition is checked before loose frame, which decides
            ' which custom conditions get computed for a window that fails early.
            bDone = oWin.iShape = WindowTypes.Oct AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bDone Then
                If oWin.CFNotSet_IsDoubleHungTransom Then
                    oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsDoubleHungTransom = False
                End If
                bDone = oWin.CF_IsDoubleHungTransom
            End If
            If bDone Then
                If oWin.CFNotSet_IsLooseFrame Then
                    oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrame = False
                End If
                bDone = oWin.CF_IsLooseFrame
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            ' Fallback: a "No Glass" octagon double hung transom without pocket replacement
            ' qualifies even if it is not a loose frame.
            If Not bDone Then
                bDone = oWin.iShape = WindowTypes.Oct AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWin.Q23_Glass_Glass)
                If bDone Then
                    If oWin.CFNotSet_IsDoubleHungTransom Then
                        oWin.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsDoubleHungTransom = False
                    End If
                    bDone = oWin.CF_IsDoubleHungTransom
                End If
                If bDone Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDone = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            If bDone Then
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeDHGEOInsDeduct", 0)
                fGaInfo = fTmp
                fTmp += (oMod.GetPriceModValue("Base Price"))
                oMod.SetPriceModValue("Base Price", fTmp)
                AddPricingHistory("Base Price", fTmp, iCount2, -1, SubUnitTypes.None, -1, "+", 87586, fGaInfo, False)
            End If

            ' Deduct from "LatitudeSHGEOInsDeduct": octagon, insulated visible glass, not loose
            ' glass, single hung transom, no pocket replacement.
            bDone = oWin.iShape = WindowTypes.Oct AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass)
            If bDone Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bDone = Not oWin.CF_IsLooseGlass
            End If
            If bDone Then
                If oWin.CFNotSet_IsSingleHungTransom Then
                    oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsSingleHungTransom = False
                End If
                bDone = oWin.CF_IsSingleHungTransom
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            ' Fallback with the identical custom-condition chain for "Single Glazed", so either
            ' glass answer leads to the same deduct assignment below.
            If Not bDone Then
                bDone = oWin.iShape = WindowTypes.Oct AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "Single Glazed" AndAlso IsVisible(oWin.Q23_Glass_Glass)
                If bDone Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDone = Not oWin.CF_IsLooseGlass
                End If
                If bDone Then
                    If oWin.CFNotSet_IsSingleHungTransom Then
                        oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bDone = oWin.CF_IsSingleHungTransom
                End If
                If bDone Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDone = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            ' Same overwrite behaviour as the other deduct rules; the identifier passed to history
            ' is distinct for each rule, so entries can be told apart.
            If bDone Then
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeSHGEOInsDeduct", 0)
                fGaInfo = fTmp
                oMod.SetPriceModValue("Insulated Glass Deduct", fTmp)
                AddPricingHistory("Insulated Glass Deduct", fTmp, iCount2, -1, SubUnitTypes.None, -1, "=", 87587, fGaInfo, False)
            End If

            ' "Base Price" counterpart for octagon single hung transoms: loose frame, single hung
            ' transom, no pocket replacement.
            bDone = oWin.iShape = WindowTypes.Oct AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bDone Then
                If oWin.CFNotSet_IsLooseFrame Then
                    oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrame = False
                End If
                bDone = oWin.CF_IsLooseFrame
            End If
            If bDone Then
                If oWin.CFNotSet_IsSingleHungTransom Then
                    oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsSingleHungTransom = False
                End If
                bDone = oWin.CF_IsSingleHungTransom
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            ' Fallback: a "No Glass" octagon single hung transom without pocket replacement.
            If Not bDone Then
                bDone = oWin.iShape = WindowTypes.Oct AndAlso oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWin.Q23_Glass_Glass)
                If bDone Then
                    If oWin.CFNotSet_IsSingleHungTransom Then
                        oWin.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleHungTransom = False
                    End If
                    bDone = oWin.CF_IsSingleHungTransom
                End If
                If bDone Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDone = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            ' If, for example, an earlier "Base Price" rule already added 10 for this window and
            ' this lookup returns 15, "Base Price" ends 25 above its value before this method ran.
            If bDone Then
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeSHGEOInsDeduct", 0)
                fGaInfo = fTmp
                fTmp += (oMod.GetPriceModValue("Base Price"))
                oMod.SetPriceModValue("Base Price", fTmp)
                AddPricingHistory("Base Price", fTmp, iCount2, -1, SubUnitTypes.None, -1, "+", 87588, fGaInfo, False)
            End If

            ' Radius sliding door transom deduct from "LatitudeSPTRadiusInsDeduct": insulated
            ' visible glass, not loose glass, sliding door transom, no pocket replacement. There
            ' is no fallback branch, so only insulated glass qualifies.
            bDone = oWin.iSeriesID = 32 AndAlso oWin.bIsRadius AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass)
            If bDone Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bDone = Not oWin.CF_IsLooseGlass
            End If
            If bDone Then
                If oWin.CFNotSet_IsSlidingDoorTransom Then
                    oWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsSlidingDoorTransom = False
                End If
                bDone = oWin.CF_IsSlidingDoorTransom
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            If bDone Then
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeSPTRadiusInsDeduct", 0)
                fGaInfo = fTmp
                oMod.SetPriceModValue("Insulated Glass Deduct", fTmp)
                AddPricingHistory("Insulated Glass Deduct", fTmp, iCount2, -1, SubUnitTypes.None, -1, "=", 87589, fGaInfo, False)
            End If

            ' "Base Price" counterpart: loose frame, sliding door transom, no pocket replacement.
            bDone = oWin.iSeriesID = 32 AndAlso oWin.bIsRadius AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bDone Then
                If oWin.CFNotSet_IsLooseFrame Then
                    oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrame = False
                End If
                bDone = oWin.CF_IsLooseFrame
            End If
            If bDone Then
                If oWin.CFNotSet_IsSlidingDoorTransom Then
                    oWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsSlidingDoorTransom = False
                End If
                bDone = oWin.CF_IsSlidingDoorTransom
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            ' Fallback: a "No Glass" radius sliding door transom without pocket replacement.
            If Not bDone Then
                bDone = oWin.iSeriesID = 32 AndAlso oWin.bIsRadius AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWin.Q23_Glass_Glass)
                If bDone Then
                    If oWin.CFNotSet_IsSlidingDoorTransom Then
                        oWin.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bDone = oWin.CF_IsSlidingDoorTransom
                End If
                If bDone Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDone = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            If bDone Then
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeSPTRadiusInsDeduct", 0)
                fGaInfo = fTmp
                fTmp += (oMod.GetPriceModValue("Base Price"))
                oMod.SetPriceModValue("Base Price", fTmp)
                AddPricingHistory("Base Price", fTmp, iCount2, -1, SubUnitTypes.None, -1, "+", 87590, fGaInfo, False)
            End If

            ' The slider rules drop the shape test entirely, so any series 32 window that is not
            ' oversized can qualify. The deduct from "LatitudeSSLInsDeduct" requires insulated
            ' visible glass, not loose frame or sash, not loose glass, single slider and no pocket
            ' replacement.
            bDone = oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass)
            If bDone Then
                If oWin.CFNotSet_IsLooseFrameOrSash Then
                    oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrameOrSash = False
                End If
                ' Negated test: a True loose-frame-or-sash result stops the chain before loose
                ' glass and single slider are evaluated.
                bDone = Not oWin.CF_IsLooseFrameOrSash
            End If
            If bDone Then
                If oWin.CFNotSet_IsLooseGlass Then
                    oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseGlass = False
                End If
                bDone = Not oWin.CF_IsLooseGlass
            End If
            If bDone Then
                If oWin.CFNotSet_IsSingleSlider Then
                    oWin.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsSingleSlider = False
                End If
                bDone = oWin.CF_IsSingleSlider
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            ' Same chain repeated for "Single Glazed" glass, reached only when the insulated chain
            ' failed.
            If Not bDone Then
                bDone = oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "Single Glazed" AndAlso IsVisible(oWin.Q23_Glass_Glass)
                If bDone Then
                    If oWin.CFNotSet_IsLooseFrameOrSash Then
                        oWin.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    bDone = Not oWin.CF_IsLooseFrameOrSash
                End If
                If bDone Then
                    If oWin.CFNotSet_IsLooseGlass Then
                        oWin.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseGlass = False
                    End If
                    bDone = Not oWin.CF_IsLooseGlass
                End If
                If bDone Then
                    If oWin.CFNotSet_IsSingleSlider Then
                        oWin.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleSlider = False
                    End If
                    bDone = oWin.CF_IsSingleSlider
                End If
                If bDone Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDone = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            ' Because this rule has no shape test, if an earlier deduct rule also passed for the
            ' window, this assignment replaces its value.
            If bDone Then
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeSSLInsDeduct", 0)
                fGaInfo = fTmp
                oMod.SetPriceModValue("Insulated Glass Deduct", fTmp)
                AddPricingHistory("Insulated Glass Deduct", fTmp, iCount2, -1, SubUnitTypes.None, -1, "=", 87591, fGaInfo, False)
            End If

            ' The last rule ("Base Price" via "LatitudeSSLInsDeduct") has three alternatives tried
            ' in turn: loose frame with any glass, then loose sash with insulated glass, then
            ' loose sash with single-glazed glass. Each alternative also needs single slider and
            ' no pocket replacement.
            bDone = oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bDone Then
                If oWin.CFNotSet_IsLooseFrame Then
                    oWin.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseFrame = False
                End If
                bDone = oWin.CF_IsLooseFrame
            End If
            If bDone Then
                If oWin.CFNotSet_IsSingleSlider Then
                    oWin.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_IsSingleSlider = False
                End If
                bDone = oWin.CF_IsSingleSlider
            End If
            If bDone Then
                If oWin.CFNotSet_KVWPocketReplacement Then
                    oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                    oWin.CFNotSet_KVWPocketReplacement = False
                End If
                bDone = Not oWin.CF_KVWPocketReplacement
            End If
            ' Reached only if the loose-frame chain failed; here a loose sash takes the place of
            ' the loose-frame requirement, and the glass must be insulated and visible.
            If Not bDone Then
                bDone = oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWin.Q23_Glass_Glass)
                If bDone Then
                    If oWin.CFNotSet_IsLooseSash Then
                        oWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseSash = False
                    End If
                    bDone = oWin.CF_IsLooseSash
                End If
                If bDone Then
                    If oWin.CFNotSet_IsSingleSlider Then
                        oWin.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleSlider = False
                    End If
                    bDone = oWin.CF_IsSingleSlider
                End If
                If bDone Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDone = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            ' Reached only if both earlier chains failed. Since the glass answer cannot equal both
            ' "Insulated" and "Single Glazed", at most one of the two loose-sash chains can pass.
            If Not bDone Then
                bDone = oWin.iSeriesID = 32 AndAlso oWin.QV17_Unit_NominalSizeAnswer <> "Oversized"
                bDone = bDone AndAlso oWin.QV23_Glass_GlassAnswer = "Single Glazed" AndAlso IsVisible(oWin.Q23_Glass_Glass)
                If bDone Then
                    If oWin.CFNotSet_IsLooseSash Then
                        oWin.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseSash = False
                    End If
                    bDone = oWin.CF_IsLooseSash
                End If
                If bDone Then
                    If oWin.CFNotSet_IsSingleSlider Then
                        oWin.CF_IsSingleSlider = CustomCondition("IsSingleSlider", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_IsSingleSlider = False
                    End If
                    bDone = oWin.CF_IsSingleSlider
                End If
                If bDone Then
                    If oWin.CFNotSet_KVWPocketReplacement Then
                        oWin.CF_KVWPocketReplacement = CustomCondition("KVWPocketReplacement", New CustomPricingConditionParam(oMod, m_iPriceBookID))
                        oWin.CFNotSet_KVWPocketReplacement = False
                    End If
                    bDone = Not oWin.CF_KVWPocketReplacement
                End If
            End If
            ' Worked example: with "Base Price" at 500 and a lookup of 30, this writes 530 and
            ' records 30 as the applied amount in history.
            If bDone Then
                fTmp = DimensionalLookup(oMod.ContainingUnit, Nothing, DimensionSets.WinWidth, False, RoundFirst.No, "LatitudeSSLInsDeduct", 0)
                fGaInfo = fTmp
                fTmp += (oMod.GetPriceModValue("Base Price"))
                oMod.SetPriceModValue("Base Price", fTmp)
                AddPricingHistory("Base Price", fTmp, iCount2, -1, SubUnitTypes.None, -1, "+", 87592, fGaInfo, False)
            End If

        Next iCount2

    End Sub

End Class
