' For each window, this decides whether a "Non-Standard Size" surcharge applies. When it does, it
' adds a formula-derived amount to that window's price-mod container and records a pricing-history
' entry. The decision is an OR of thirteen rule groups, and each group is an AND chain over the
' nominal-size answer, product type and custom-sizing codes, frame width or height, and named
' custom conditions. Control passes from group to group through the single flag bAdder: a group
' starts only while bAdder is still False, and inside a group each step runs only while it is
' still True. Named conditions are evaluated lazily through CustomCondition and cached on the
' window info under paired CF_ and CFNotSet_ fields, so each one is computed at most once per
' window however many groups test it. The container for window i is m_lUnitPriceMods.Item(i), so
' that list and lWinInfos must line up index for index.
Option Strict Off
Option Explicit On
Imports System.Math

Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing

    ''' <summary>
    ''' The window loop reads lWinInfos, lGaInfos and m_lUnitPriceMods at every index from 0 to
    ''' iWindowCount - 1, so each must hold at least that many entries. The window-set search reads
    ''' lWsInfos from 0 to iWindowsetCount - 1. With an iWindowCount of zero the loop body never
    ''' runs, and no condition, value or history call is made.
    ''' </summary>
    <JitInPKCaching> _
    Private Sub GeneratePriceMods_PB7_S70(ByVal iWindowCount As Integer, _
            ByVal iMullCount As Integer, _
            ByVal iWindowsetCount As Integer, _
            ByVal oWrap As WeltaRia.AVSAWrapping, _
            ByVal wrapProps As WrapInfo_PB7, _
            ByVal lWsInfos() As WindowSetInfo_PB7, _
            ByVal lMullInfos() As MullInfo_PB7, _
            ByVal lWinInfos() As WindowInfo_PB7, _
            ByVal lGaInfos() As GrilleAppInfo_PB7, _
            ByVal lGlassInfos()() As GlassInfo_PB7, _
            ByVal lSlabInfos()() As SlabInfo_PB7, _
            ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        '------------------------
        'Customer Request: 9160
        'Start defined block 7
        'Sub  sub70 "Price Book 70"
        Dim dStarVal As Single
        ' dDiff keeps the amount produced by the formula before it is merged with the existing mod
        ' value, so the history entry can report the increment as well as the new total.
        Dim dDiff As Single
        ' oGa is refreshed each window from lGaInfos at the same index as the window info.
        Dim oGa As GrilleAppInfo_PB7
        ' bAdder carries the running verdict. Within a group it goes False at the first failed
        ' test, and across groups any True result skips every later group.
        Dim bAdder As Boolean
        ' oPMC is the current window's price-mod container. It is read and written under the key
        ' "Non-Standard Size" and is also wrapped into every condition and value parameter, so
        ' those calls see the same container.
        Dim oPMC As WeltaRia.PKLibrary.NonCS_Pricing.PriceModContainer
        Dim w As WindowInfo_PB7
        ' ws is set to Nothing only once, outside the loop. If no window set contains the current
        ' window, ws keeps the set found for the previous window, or Nothing for the first window.
        Dim ws As WindowSetInfo_PB7 = Nothing
        Dim i As Integer
        Dim j As Integer


        ' Each pass handles one window end to end: locate its set, run the rule groups, then apply
        ' the charge if any group passed.
        For i = 0 To iWindowCount - 1
            ' Pairing by index means the container used for window i is m_lUnitPriceMods.Item(i),
            ' not one looked up from the window itself.
            oPMC = m_lUnitPriceMods.Item(i)
            w = lWinInfos(i)
            oGa = lGaInfos(i)
            ' This is a linear search where the first matching set wins. Exit For stops the scan,
            ' so a window listed in several sets maps to the lowest-indexed one. The cost is up to
            ' iWindowsetCount Contains calls per window.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(w.oWindow) Then
                    ws = lWsInfos(j)
                    Exit For
                End If
            Next

#Region "Price Formation"


            'Generated from table "Non-Standard Size"
            'And exclude conditions and miscellaneous band exclude
            'Exclude condition groups
            bAdder = Not (w.QV17_Unit_NominalSizeAnswer = "Oversized")
            ' Group 1 begins here. The Oversized test just above uses plain string equality, so
            ' only the exact answer "Oversized" fails; any other answer, including an unanswered
            ' one, lets the chain go on.
            If bAdder Then
                ' This is the lazy-cache pattern used throughout. CFNotSet_X being True means X
                ' has not been evaluated for this window. The result is stored in CF_X and the
                ' flag is cleared, so every later test of X reuses the stored value instead of
                ' calling CustomCondition again. Each call gets a fresh parameter built from oPMC
                ' and m_iPriceBookID.
                If w.CFNotSet_IsCasement Then
                    w.CF_IsCasement = CustomCondition("IsCasement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    w.CFNotSet_IsCasement = False
                End If
                ' In this group the unit must be a casement, so a False result ends group 1 with
                ' bAdder False.
                bAdder = w.CF_IsCasement
            End If
            ' This step runs only when the unit passed the size test and IsCasement, so conditions
            ' further down the chain are not evaluated at all for windows that already failed.
            If bAdder Then
                If w.CFNotSet_IsCustomSizeUnit Then
                    w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    w.CFNotSet_IsCustomSizeUnit = False
                End If
                ' A custom-size unit is required here. Groups 5 to 13 also test this same cached
                ' value.
                bAdder = w.CF_IsCustomSizeUnit
            End If
            If bAdder Then
                If w.CFNotSet_IsSpecialGeoStat Then
                    w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    w.CFNotSet_IsSpecialGeoStat = False
                End If
                ' The polarity is reversed here: the group passes only when IsSpecialGeoStat is
                ' False.
                bAdder = Not w.CF_IsSpecialGeoStat
            End If
            If bAdder Then
                If w.CFNotSet_IsSpecialRadius Then
                    w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    w.CFNotSet_IsSpecialRadius = False
                End If
                ' This is also an exclusion: a special-radius unit fails group 1.
                bAdder = Not w.CF_IsSpecialRadius
            End If
            If bAdder Then
                If w.CFNotSet_IsVinyl Then
                    w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    w.CFNotSet_IsVinyl = False
                End If
                ' Vinyl units are excluded. Every group except 5 and 12 repeats this exclusion.
                bAdder = Not w.CF_IsVinyl
            End If
            If bAdder Then
                If w.CFNotSet_UseFormulaBasedPricing Then
                    w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    w.CFNotSet_UseFormulaBasedPricing = False
                End If
                ' The last step requires formula-based pricing, so bAdder ends True only if every
                ' earlier step passed and this condition is True.
                bAdder = w.CF_UseFormulaBasedPricing
            End If

            'OR
            If Not bAdder Then
                ' Groups 2 to 4 first test plain fields: product type 23, one custom-sizing code,
                ' and not Oversized. A window that does not match never triggers the
                ' custom-condition calls below.
                bAdder = (w.iPType = 23 AndAlso w.iCustomSizing = 2 AndAlso w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bAdder Then
                    ' Here IsFrenchCSpricedAsCS must be False. Groups 5 and 12 require the same
                    ' cached value to be True, so one window cannot pass both kinds of group
                    ' through it.
                    If w.CFNotSet_IsFrenchCSpricedAsCS Then
                        w.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' If the French-casement-priced-as-casement condition holds, group 2 fails,
                    ' and control falls to group 3 with bAdder False.
                    bAdder = Not w.CF_IsFrenchCSpricedAsCS
                End If
                If bAdder Then
                    ' IsInswingFrenchCasement is evaluated only in groups 2 to 4. It must be False
                    ' here.
                    If w.CFNotSet_IsInswingFrenchCasement Then
                        w.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    ' An inswing French casement fails this group.
                    bAdder = Not w.CF_IsInswingFrenchCasement
                End If
                If bAdder Then
                    ' IsSpecialRadius may already be cached from group 1, but only if group 1 got
                    ' past its IsCasement step. For example, if IsCasement was False, group 1
                    ' stopped early and the value is computed here for the first time.
                    If w.CFNotSet_IsSpecialRadius Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    ' Special-radius units are excluded, as in group 1.
                    bAdder = Not w.CF_IsSpecialRadius
                End If
                If bAdder Then
                    ' Vinyl is excluded here too. The cached value from group 1 is reused if group
                    ' 1 reached that step.
                    If w.CFNotSet_IsVinyl Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A vinyl unit ends group 2 with bAdder False.
                    bAdder = Not w.CF_IsVinyl
                End If
                If bAdder Then
                    ' Formula-based pricing is required to finish the group.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' A True result here makes every remaining group's Not bAdder guard skip, so
                    ' no further conditions are evaluated for this window.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            'OR
            If Not bAdder Then
                ' Group 3 differs from group 2 only in requiring a custom-sizing code of 3. Since
                ' iCustomSizing holds a single value, at most one of groups 2 to 4 can pass this
                ' first test for a given window.
                bAdder = (w.iPType = 23 AndAlso w.iCustomSizing = 3 AndAlso w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bAdder Then
                    ' If this block is reached with bAdder True, the sizing code is 3, so group 2
                    ' failed its first test and evaluated no conditions. Any cached values here
                    ' therefore come only from group 1 or from earlier runs.
                    If w.CFNotSet_IsFrenchCSpricedAsCS Then
                        w.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' The same exclusion as in group 2 applies: a French casement priced as a
                    ' casement fails.
                    bAdder = Not w.CF_IsFrenchCSpricedAsCS
                End If
                If bAdder Then
                    ' Inswing French casements are excluded.
                    If w.CFNotSet_IsInswingFrenchCasement Then
                        w.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    ' A True inswing result ends group 3 with bAdder False.
                    bAdder = Not w.CF_IsInswingFrenchCasement
                End If
                If bAdder Then
                    ' Special-radius units are excluded.
                    If w.CFNotSet_IsSpecialRadius Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    ' A True cached or fresh radius result fails the group.
                    bAdder = Not w.CF_IsSpecialRadius
                End If
                If bAdder Then
                    ' Vinyl units are excluded.
                    If w.CFNotSet_IsVinyl Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A True vinyl result fails the group.
                    bAdder = Not w.CF_IsVinyl
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' The group's result is decided by the formula-pricing condition once every
                    ' exclusion has passed.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            'OR
            If Not bAdder Then
                ' Group 4 requires a custom-sizing code of 4, with otherwise the same chain as
                ' groups 2 and 3.
                bAdder = (w.iPType = 23 AndAlso w.iCustomSizing = 4 AndAlso w.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bAdder Then
                    ' The same reasoning as group 3 applies: a code of 4 means groups 2 and 3 both
                    ' failed their first test, so nothing cached here came from them.
                    If w.CFNotSet_IsFrenchCSpricedAsCS Then
                        w.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' French casements priced as casements are excluded.
                    bAdder = Not w.CF_IsFrenchCSpricedAsCS
                End If
                If bAdder Then
                    ' Inswing French casements are excluded.
                    If w.CFNotSet_IsInswingFrenchCasement Then
                        w.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    ' A True result fails group 4.
                    bAdder = Not w.CF_IsInswingFrenchCasement
                End If
                If bAdder Then
                    ' Special-radius units are excluded.
                    If w.CFNotSet_IsSpecialRadius Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    ' A True result fails group 4.
                    bAdder = Not w.CF_IsSpecialRadius
                End If
                If bAdder Then
                    ' Vinyl units are excluded.
                    If w.CFNotSet_IsVinyl Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A True result fails group 4.
                    bAdder = Not w.CF_IsVinyl
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' This is the last of the product-type-23 groups.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            If Not bAdder Then
                ' Group 5 does not test the nominal-size answer, so an Oversized unit can still
                ' qualify here. The four lines AND together, leaving bAdder True only when the
                ' frame width is none of 72, 48, 40 or 60 and D19_FrameWidthFree is visible. For
                ' example, a visible width of 50 passes, 48 fails at the second line, and any
                ' invisible field fails at the first.
                bAdder = (w.DV19_FrameWidthValue <> 72 AndAlso IsVisible(w.D19_FrameWidthFree))
                ' This excludes a width of 48. It repeats the visibility test, which has the same
                ' result each time.
                bAdder = (bAdder AndAlso w.DV19_FrameWidthValue <> 48 AndAlso IsVisible(w.D19_FrameWidthFree))
                ' This excludes a width of 40.
                bAdder = (bAdder AndAlso w.DV19_FrameWidthValue <> 40 AndAlso IsVisible(w.D19_FrameWidthFree))
                ' This excludes a width of 60. After this line, bAdder holds the combined
                ' width-band result.
                bAdder = (bAdder AndAlso w.DV19_FrameWidthValue <> 60 AndAlso IsVisible(w.D19_FrameWidthFree))
                'Make sure that the exclude conditions are met for cell
                If bAdder Then
                    ' These cell conditions run only when the width test passed, so standard
                    ' widths never trigger these CustomCondition calls.
                    If w.CFNotSet_IsCustomSizeUnit Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' A custom-size unit is required.
                    bAdder = w.CF_IsCustomSizeUnit
                End If
                If bAdder Then
                    ' IsFrenchCasement is tested only in groups 5 and 12, and here it must be
                    ' True.
                    If w.CFNotSet_IsFrenchCasement Then
                        w.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsFrenchCasement = False
                    End If
                    ' A unit that is not a French casement fails group 5.
                    bAdder = w.CF_IsFrenchCasement
                End If
                If bAdder Then
                    ' Unlike groups 2 to 4, IsFrenchCSpricedAsCS must be True here.
                    If w.CFNotSet_IsFrenchCSpricedAsCS Then
                        w.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' A False result fails group 5.
                    bAdder = w.CF_IsFrenchCSpricedAsCS
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' There are no vinyl or radius exclusions in this group.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            'Make sure that the exclude conditions are met for band
            'For each miscellaneous exclude conditions specified in exclude condition grouping set
            If Not bAdder Then
                ' Group 6 restores the Oversized exclusion and targets awnings. Groups 6 to 10
                ' share the chain: custom size, not special geo-stat, not special radius, not
                ' vinyl, formula pricing.
                bAdder = Not (w.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bAdder Then
                    ' IsAwning is first needed here. Group 13 later reuses this cached value.
                    If w.CFNotSet_IsAwning Then
                        w.CF_IsAwning = CustomCondition("IsAwning", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsAwning = False
                    End If
                    ' A unit that is not an awning fails group 6.
                    bAdder = w.CF_IsAwning
                End If
                If bAdder Then
                    ' The custom-size condition is likely already cached from earlier groups, so
                    ' this usually reads the stored field.
                    If w.CFNotSet_IsCustomSizeUnit Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' A custom-size unit is required.
                    bAdder = w.CF_IsCustomSizeUnit
                End If
                If bAdder Then
                    ' Special geo-stat units are excluded.
                    If w.CFNotSet_IsSpecialGeoStat Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialGeoStat
                End If
                If bAdder Then
                    ' Special-radius units are excluded.
                    If w.CFNotSet_IsSpecialRadius Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialRadius
                End If
                If bAdder Then
                    ' Vinyl units are excluded.
                    If w.CFNotSet_IsVinyl Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsVinyl
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' This sets the group-6 result.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            'For each miscellaneous exclude conditions specified in exclude condition grouping set
            If Not bAdder Then
                ' Group 7 has the same chain as group 6 but keys on IsCasementAwningTransom
                ' instead of IsAwning.
                bAdder = Not (w.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bAdder Then
                    ' IsCasementAwningTransom is tested only in this group.
                    If w.CFNotSet_IsCasementAwningTransom Then
                        w.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCasementAwningTransom = False
                    End If
                    ' This condition is required to be True.
                    bAdder = w.CF_IsCasementAwningTransom
                End If
                If bAdder Then
                    ' A custom-size unit is required.
                    If w.CFNotSet_IsCustomSizeUnit Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' A False result fails group 7.
                    bAdder = w.CF_IsCustomSizeUnit
                End If
                If bAdder Then
                    ' Special geo-stat units are excluded.
                    If w.CFNotSet_IsSpecialGeoStat Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialGeoStat
                End If
                If bAdder Then
                    ' Special-radius units are excluded.
                    If w.CFNotSet_IsSpecialRadius Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialRadius
                End If
                If bAdder Then
                    ' Vinyl units are excluded.
                    If w.CFNotSet_IsVinyl Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsVinyl
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' This sets the group-7 result.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            'For each miscellaneous exclude conditions specified in exclude condition grouping set
            If Not bAdder Then
                ' Group 8 has the same chain keyed on IsCasementAwningPicture.
                bAdder = Not (w.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bAdder Then
                    ' IsCasementAwningPicture is tested only in this group.
                    If w.CFNotSet_IsCasementAwningPicture Then
                        w.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCasementAwningPicture = False
                    End If
                    ' This condition is required to be True.
                    bAdder = w.CF_IsCasementAwningPicture
                End If
                If bAdder Then
                    ' A custom-size unit is required.
                    If w.CFNotSet_IsCustomSizeUnit Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' A False result fails group 8.
                    bAdder = w.CF_IsCustomSizeUnit
                End If
                If bAdder Then
                    ' Special geo-stat units are excluded.
                    If w.CFNotSet_IsSpecialGeoStat Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialGeoStat
                End If
                If bAdder Then
                    ' Special-radius units are excluded.
                    If w.CFNotSet_IsSpecialRadius Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialRadius
                End If
                If bAdder Then
                    ' Vinyl units are excluded.
                    If w.CFNotSet_IsVinyl Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsVinyl
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' This sets the group-8 result.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            'For each miscellaneous exclude conditions specified in exclude condition grouping set
            If Not bAdder Then
                ' Group 9 targets casement bays and adds one step the earlier groups lack: the bay
                ' must not be a standard-size bay.
                bAdder = Not (w.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bAdder Then
                    ' IsCasementBay is tested only in this group.
                    If w.CFNotSet_IsCasementBay Then
                        w.CF_IsCasementBay = CustomCondition("IsCasementBay", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCasementBay = False
                    End If
                    ' This condition is required to be True.
                    bAdder = w.CF_IsCasementBay
                End If
                If bAdder Then
                    ' A custom-size unit is required.
                    If w.CFNotSet_IsCustomSizeUnit Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' A False result fails group 9.
                    bAdder = w.CF_IsCustomSizeUnit
                End If
                If bAdder Then
                    ' Special geo-stat units are excluded.
                    If w.CFNotSet_IsSpecialGeoStat Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialGeoStat
                End If
                If bAdder Then
                    ' Special-radius units are excluded.
                    If w.CFNotSet_IsSpecialRadius Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialRadius
                End If
                If bAdder Then
                    ' IsStandardSizeBay comes before the vinyl test, so it is evaluated even for
                    ' vinyl bays that reach this step.
                    If w.CFNotSet_IsStandardSizeBay Then
                        w.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsStandardSizeBay = False
                    End If
                    ' A standard-size bay fails group 9.
                    bAdder = Not w.CF_IsStandardSizeBay
                End If
                If bAdder Then
                    ' Vinyl units are excluded.
                    If w.CFNotSet_IsVinyl Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsVinyl
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' This sets the group-9 result.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            'For each miscellaneous exclude conditions specified in exclude condition grouping set
            If Not bAdder Then
                ' Group 10 mirrors group 9 for casement bows, with a standard-size-bow exclusion.
                bAdder = Not (w.QV17_Unit_NominalSizeAnswer = "Oversized")
                If bAdder Then
                    ' IsCasementBow is tested only in this group.
                    If w.CFNotSet_IsCasementBow Then
                        w.CF_IsCasementBow = CustomCondition("IsCasementBow", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCasementBow = False
                    End If
                    ' This condition is required to be True.
                    bAdder = w.CF_IsCasementBow
                End If
                If bAdder Then
                    ' A custom-size unit is required.
                    If w.CFNotSet_IsCustomSizeUnit Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' A False result fails group 10.
                    bAdder = w.CF_IsCustomSizeUnit
                End If
                If bAdder Then
                    ' Special geo-stat units are excluded.
                    If w.CFNotSet_IsSpecialGeoStat Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialGeoStat
                End If
                If bAdder Then
                    ' Special-radius units are excluded.
                    If w.CFNotSet_IsSpecialRadius Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialRadius
                End If
                If bAdder Then
                    ' IsStandardSizeBow is tested only here.
                    If w.CFNotSet_IsStandardSizeBow Then
                        w.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsStandardSizeBow = False
                    End If
                    ' A standard-size bow fails group 10.
                    bAdder = Not w.CF_IsStandardSizeBow
                End If
                If bAdder Then
                    ' Vinyl units are excluded.
                    If w.CFNotSet_IsVinyl Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsVinyl
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' This sets the group-10 result.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            'Exclude Conditions for non-band row or column definitions
            If Not bAdder Then
                ' Group 11 has no nominal-size test and starts directly from IsCasement. For a
                ' unit answered "Oversized", group 1 stopped before IsCasement, so it is computed
                ' here for the first time.
                If w.CFNotSet_IsCasement Then
                    w.CF_IsCasement = CustomCondition("IsCasement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    w.CFNotSet_IsCasement = False
                End If
                ' A non-casement unit fails group 11.
                bAdder = w.CF_IsCasement
                If bAdder Then
                    ' A custom-size unit is required.
                    If w.CFNotSet_IsCustomSizeUnit Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' A False result fails group 11.
                    bAdder = w.CF_IsCustomSizeUnit
                End If
                If bAdder Then
                    ' IsOversizedCsPricedAsPicture is needed only in groups 11 and 13, and must be
                    ' True.
                    If w.CFNotSet_IsOversizedCsPricedAsPicture Then
                        w.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    ' A False result fails the group.
                    bAdder = w.CF_IsOversizedCsPricedAsPicture
                End If
                If bAdder Then
                    ' Special geo-stat units are excluded.
                    If w.CFNotSet_IsSpecialGeoStat Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialGeoStat
                End If
                If bAdder Then
                    ' Special-radius units are excluded.
                    If w.CFNotSet_IsSpecialRadius Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialRadius
                End If
                If bAdder Then
                    ' Vinyl units are excluded.
                    If w.CFNotSet_IsVinyl Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsVinyl
                End If
                If bAdder Then
                    ' IsVistaLuxe is excluded only in this group. Group 13, which otherwise
                    ' matches, does not test it.
                    If w.CFNotSet_IsVistaLuxe Then
                        w.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVistaLuxe = False
                    End If
                    ' A True result fails group 11.
                    bAdder = Not w.CF_IsVistaLuxe
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' This sets the group-11 result.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            If Not bAdder Then
                ' Group 12 is the height counterpart of group 5. bAdder is True only when the
                ' frame height is neither 66 nor 72 and D27_FrameHeightFree is visible. For
                ' example, a visible height of 70 passes and 66 fails, with no Oversized test.
                bAdder = (w.DV27_FrameHeightValue <> 66 AndAlso IsVisible(w.D27_FrameHeightFree))
                ' This excludes a height of 72 and repeats the visibility test.
                bAdder = (bAdder AndAlso w.DV27_FrameHeightValue <> 72 AndAlso IsVisible(w.D27_FrameHeightFree))
                'Make sure that the exclude conditions are met for cell
                If bAdder Then
                    ' A custom-size unit is required.
                    If w.CFNotSet_IsCustomSizeUnit Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' A False result fails group 12.
                    bAdder = w.CF_IsCustomSizeUnit
                End If
                If bAdder Then
                    ' A French casement is required, as in group 5.
                    If w.CFNotSet_IsFrenchCasement Then
                        w.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsFrenchCasement = False
                    End If
                    ' A False result fails the group.
                    bAdder = w.CF_IsFrenchCasement
                End If
                If bAdder Then
                    ' A French casement priced as a casement is required to be True here.
                    If w.CFNotSet_IsFrenchCSpricedAsCS Then
                        w.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' A False result fails the group.
                    bAdder = w.CF_IsFrenchCSpricedAsCS
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' This sets the group-12 result.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            'Make sure that the exclude conditions are met for band
            If Not bAdder Then
                ' Group 13 is group 11's chain with IsAwning in place of IsCasement and without
                ' the IsVistaLuxe step. IsAwning is cached from group 6 unless group 6 stopped at
                ' its Oversized test.
                If w.CFNotSet_IsAwning Then
                    w.CF_IsAwning = CustomCondition("IsAwning", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                    w.CFNotSet_IsAwning = False
                End If
                ' A non-awning unit fails group 13.
                bAdder = w.CF_IsAwning
                If bAdder Then
                    ' A custom-size unit is required.
                    If w.CFNotSet_IsCustomSizeUnit Then
                        w.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsCustomSizeUnit = False
                    End If
                    ' A False result fails the group.
                    bAdder = w.CF_IsCustomSizeUnit
                End If
                If bAdder Then
                    ' This is likely cached from group 11 if that group got this far.
                    If w.CFNotSet_IsOversizedCsPricedAsPicture Then
                        w.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    ' A False result fails the group.
                    bAdder = w.CF_IsOversizedCsPricedAsPicture
                End If
                If bAdder Then
                    ' Special geo-stat units are excluded.
                    If w.CFNotSet_IsSpecialGeoStat Then
                        w.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialGeoStat = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialGeoStat
                End If
                If bAdder Then
                    ' Special-radius units are excluded.
                    If w.CFNotSet_IsSpecialRadius Then
                        w.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsSpecialRadius = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsSpecialRadius
                End If
                If bAdder Then
                    ' Vinyl units are excluded.
                    If w.CFNotSet_IsVinyl Then
                        w.CF_IsVinyl = CustomCondition("IsVinyl", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_IsVinyl = False
                    End If
                    ' A True result fails the group.
                    bAdder = Not w.CF_IsVinyl
                End If
                If bAdder Then
                    ' Formula-based pricing is required.
                    If w.CFNotSet_UseFormulaBasedPricing Then
                        w.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingConditionParam(oPMC, Me.m_iPriceBookID))
                        w.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    ' This final group result decides whether the charge below is applied.
                    bAdder = w.CF_UseFormulaBasedPricing
                End If
            End If

            ' The charge is applied once per window, however many groups would have passed,
            ' because a True result stops all later groups.
            If bAdder Then
                ' The amount is not taken from a table. It is obtained by name from CustomValue,
                ' using a value parameter built from the same container and price book as the
                ' conditions.
                dStarVal = CustomValue("ReturnNonStandardSizeChargeByFormula", New WeltaRia.PKLibrary.NonCS_Pricing.CustomPricingValueParam(oPMC, Me.m_iPriceBookID))
                dDiff = dStarVal
                ' The formula amount is added onto whatever the container already holds for this
                ' mod rather than replacing it. For example, if the formula returns 25 and the mod
                ' already holds 10, the stored value becomes 35.
                dStarVal = dStarVal + oPMC.GetPriceModValue("Non-Standard Size")
                oPMC.SetPriceModValue("Non-Standard Size", dStarVal)
                ' The history entry gets the new running total in dStarVal, the window index i,
                ' and the increment in dDiff. Following the example above, that is 35 as the total
                ' and 25 as the difference.
                AddPricingHistory("Non-Standard Size", dStarVal, i, -1, CType(-1, WeltaRia.SubUnitTypes), -1, "+", 85898, dDiff, False)
            End If

#End Region

        Next
        '------------------------
        'end defined block 7
        'End Sub
    End Sub

End Class
