' Works out price modifiers for each window from five numbered pricing rules and logs every value
' it applies. For each window index it takes that window's PriceModContainer from m_lUnitPriceMods
' and tests each rule against the WindowInfo_PB7 answers and a set of named custom conditions.
' When a rule matches, it gets a price from a DataAccess price-list lookup or a named CustomValue
' script. It stores the price in the container under a modifier name, then calls AddPricingHistory
' with the rule number and operator. Custom condition results are cached on the WindowInfo_PB7
' object the first time a rule needs them, so later rules for the same window reuse them. Rule
' order matters, because rule 86494 adds to the "Single Hung" value that rule 86231 may have just
' set.
#If Not PocketPC Then
Imports System.Math
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.ClassLibrary
Imports WeltaRia.Interface
Imports WeltaRia
#End If

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "PART OF: GeneratePriceMods_PB7()"
    ''' <summary>
    ''' Runs rules 86230, 86231, 86494, 86234 and 86237, in that order, for windows 0 to
    ''' iWindowCount - 1. m_lUnitPriceMods, lWinInfos and lGaInfos are indexed by the same window
    ''' index, so each needs at least iWindowCount entries. lWsInfos needs at least iWindowsetCount
    ''' entries. The mull, glass, slab, wood panel, wrap and grille parameters only reach this code
    ''' as arguments. Each rule's outcome goes into the container it reads from m_lUnitPriceMods for
    ''' that window.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S114(ByVal iWindowCount As Integer, _
    ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, _
    ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, _
    ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, _
    ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' resultPri is the value written to the container and to history. resultMod is the rule's
        ' own contribution. They are equal for "=" rules and differ only for the "+" rule, where
        ' resultPri is the running total.
        Dim resultMod As Single
        Dim resultPri As Single
        Dim ga As GrilleAppInfo_PB7
        ' Inputs to LookupPricingAttr: the price-list name, the part key and the sub key. Only
        ' lookup rules set them.
        Dim sPart As String
        Dim sSub As String
        Dim sPL As String
        ' Holds the outcome of the current rule while its conditions are checked one by one. A
        ' False result at any step skips every later check in that clause, including the
        ' CustomCondition calls.
        Dim bPriceOnly As Boolean
        Dim pmc As PriceModContainer
        Dim iWIndex As Integer
        Dim iWSIndex As Integer
        Dim win As WindowInfo_PB7
        ' ws is set to Nothing only once, before the loop. When no window set contains the current
        ' window, ws keeps the value found for an earlier window, or stays Nothing for the first
        ' one.
        Dim ws As WindowSetInfo_PB7 = Nothing
        For iWIndex = 0 To iWindowCount - 1
            ' The container comes from the instance field, not from a parameter, so every
            ' SetPriceModValue below changes state that outlives this call.
            pmc = m_lUnitPriceMods(iWIndex)
            win = lWinInfos(iWIndex)
            ga = lGaInfos(iWIndex)
            For iWSIndex = 0 To iWindowsetCount - 1
                ' Takes the first window set whose Windows collection holds this window's oWindow.
                ' If a window belongs to more than one set, later sets are never chosen.
                If lWsInfos(iWSIndex).windowSet.Windows.Contains(win.oWindow) Then
                    ws = lWsInfos(iWSIndex)
                    Exit For
                End If
            Next iWSIndex

            '#86230
            bPriceOnly = win.DV19_FrameWidthValue > 48 AndAlso IsVisible(win.D19_FrameWidthFree)
            ' Rule 86230, clause one: frame width over 48 with its field visible, vintage answer
            ' exactly "Lock Box", awning, and loose frame. The comparison is case-sensitive text
            ' equality, so "lock box" does not match. Example: width 50, visible, "Lock Box" and
            ' IsAwning True means clause one depends only on IsLooseFrame.
            bPriceOnly = bPriceOnly AndAlso win.QV21_Unit_VintageAnswer = "Lock Box"
            If bPriceOnly Then
                ' Lazy cache: a set CFNotSet flag means CustomCondition has not been run for this
                ' window. The result is stored in the CF field and the flag is cleared, so each
                ' named condition runs at most once per window here. Clearing the flag before
                ' storing the value would leave a default in the CF field.
                If win.CFNotSet_IsAwning Then
                    win.CF_IsAwning = CustomCondition("IsAwning", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsAwning = False
                End If
                ' Overwrites the running result instead of combining it. If IsAwning is False, the
                ' loose-frame check below is skipped.
                bPriceOnly = win.CF_IsAwning
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseFrame Then
                    win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseFrame = False
                End If
                bPriceOnly = win.CF_IsLooseFrame
            End If
            ' Clause two is reached only when clause one failed, which makes the clauses an OR. It
            ' repeats clause one with frame height over 36 in place of width. Example: width 40
            ' and height 40 fail clause one at its first step but can pass here. Conditions cached
            ' in clause one are not evaluated again.
            If Not bPriceOnly Then
                bPriceOnly = win.DV27_FrameHeightValue > 36 AndAlso IsVisible(win.D27_FrameHeightFree)
                bPriceOnly = bPriceOnly AndAlso win.QV21_Unit_VintageAnswer = "Lock Box"
                If bPriceOnly Then
                    If win.CFNotSet_IsAwning Then
                        win.CF_IsAwning = CustomCondition("IsAwning", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsAwning = False
                    End If
                    bPriceOnly = win.CF_IsAwning
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bPriceOnly = win.CF_IsLooseFrame
                End If
            End If
            ' Clause three needs only "Lock Box", casement and loose frame, with no size test. A
            ' Lock Box casement with a loose frame therefore matches at any size. IsLooseFrame may
            ' already be cached from the earlier clauses.
            If Not bPriceOnly Then
                bPriceOnly = win.QV21_Unit_VintageAnswer = "Lock Box"
                If bPriceOnly Then
                    If win.CFNotSet_IsCasement Then
                        win.CF_IsCasement = CustomCondition("IsCasement", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsCasement = False
                    End If
                    bPriceOnly = win.CF_IsCasement
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseFrame Then
                        win.CF_IsLooseFrame = CustomCondition("IsLooseFrame", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseFrame = False
                    End If
                    bPriceOnly = win.CF_IsLooseFrame
                End If
            End If
            ' Any of the three clauses reaching True prices the lock box. The part key is the
            ' window's pricing lookup answer, and the sub key is left empty.
            If bPriceOnly Then
                sPart = win.QV16_Unit_PricingLookupAnswer
                sSub = String.Empty
                sPL = "CS Lockbox Add 2017"

                ' The cast needs this instance to be a VSAPKLibrary at run time, or it throws
                ' InvalidCastException. The "0" argument is passed unchanged to every lookup in
                ' this method.
                resultPri = CType(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPL, "0", sPart, sSub, m_iPriceBookID)

                resultMod = resultPri

                ' SetPriceModValue replaces any earlier "Lock Box Prep" value for this window
                ' rather than adding to it, which is why history records "=".
                pmc.SetPriceModValue("Lock Box Prep", resultPri)

                ' The arguments are the modifier name, the stored value, the window index, three
                ' skipped optional arguments, the operator, the rule number and the contribution.
                ' The same pattern is used by every rule below.
                AddPricingHistory("Lock Box Prep", resultPri, iWIndex, , , , "=", 86230, resultMod)
            End If

            '#86231
            bPriceOnly = win.iPType = ProductTypes.SingleHung
            ' Rule 86231 applies to single-hung product types that fail every exclusion below. The
            ' exclusions are component part kit, loose combination, loose glass, loose grille,
            ' loose jambliner, loose sash, loose screen and vinyl. The first condition that comes
            ' back True stops the chain, so the remaining conditions stay uncached for later
            ' rules.
            If bPriceOnly Then
                If win.CFNotSet_IsComponentPartKit Then
                    win.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsComponentPartKit = False
                End If
                ' The Not makes this an exclusion: the rule survives only when the cached
                ' condition is False.
                bPriceOnly = Not win.CF_IsComponentPartKit
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseCombination Then
                    win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseCombination = False
                End If
                bPriceOnly = Not win.CF_IsLooseCombination
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseGlass Then
                    win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseGlass = False
                End If
                bPriceOnly = Not win.CF_IsLooseGlass
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseGrille Then
                    win.CF_IsLooseGrille = CustomCondition("IsLooseGrille", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseGrille = False
                End If
                bPriceOnly = Not win.CF_IsLooseGrille
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseJambliner Then
                    win.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseJambliner = False
                End If
                bPriceOnly = Not win.CF_IsLooseJambliner
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseSash Then
                    win.CF_IsLooseSash = CustomCondition("IsLooseSash", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseSash = False
                End If
                bPriceOnly = Not win.CF_IsLooseSash
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseScreen Then
                    win.CF_IsLooseScreen = CustomCondition("IsLooseScreen", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseScreen = False
                End If
                bPriceOnly = Not win.CF_IsLooseScreen
            End If
            ' Vinyl excludes this rule. By contrast, rule 86237 requires IsVinyl to be True, and
            ' both read the same cached value.
            If bPriceOnly Then
                If win.CFNotSet_IsVinyl Then
                    win.CF_IsVinyl = CustomCondition("IsVinyl", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsVinyl = False
                End If
                bPriceOnly = Not win.CF_IsVinyl
            End If
            If bPriceOnly Then
                ' CStr on the ProductTypes value gives its numeric value as text, so the part key
                ' is a number rather than the member name. The sub key is the model answer.
                sPart = CStr(win.iPType)
                sSub = win.QV35_Unit_ModelAnswer
                sPL = "SingleHungAdd 2017"

                resultPri = CType(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPL, "0", sPart, sSub, m_iPriceBookID)

                resultMod = resultPri

                ' Sets "Single Hung", replacing any earlier value. Rule 86494 below reads this
                ' value back.
                pmc.SetPriceModValue("Single Hung", resultPri)

                AddPricingHistory("Single Hung", resultPri, iWIndex, , , , "=", 86231, resultMod)
            End If

            '#86494
            bPriceOnly = win.iPType = ProductTypes.SingleHung AndAlso win.QV35_Unit_ModelAnswer = "Sterling" AndAlso _
                IsVisible(win.Q35_Unit_Model)
            ' Rule 86494 needs a visible single-hung "Sterling" model with a visible answer of
            ' "Yes" to both sashes stationary. Because of AndAlso, IsVisible on the model question
            ' runs only after the product type and model text have matched.
            bPriceOnly = bPriceOnly AndAlso win.QV186_Unit_BothSashStationaryAnswer = "Yes" AndAlso _
                IsVisible(win.Q186_Unit_BothSashStationary)
            If bPriceOnly Then
                ' The price comes from the named custom value script, not from a price-list
                ' lookup. It is kept in resultMod as this rule's contribution.
                resultPri = CustomValue("ReturnFixedSashPrice", _
                    New CustomPricingValueParam(pmc, m_iPriceBookID))

                resultMod = resultPri

                ' Adds the script price to whatever "Single Hung" value the container already
                ' holds, which rule 86231 may have just set. Example: 86231 stored 40 and the
                ' script returns 15, so "Single Hung" becomes 55, and history logs 55 with
                ' contribution 15.
                resultPri += CSng(pmc.GetPriceModValue("Single Hung"))
                pmc.SetPriceModValue("Single Hung", resultPri)

                ' Logged with "+" because the stored value includes the earlier amount. resultMod
                ' keeps only the added part.
                AddPricingHistory("Single Hung", resultPri, iWIndex, , , , "+", 86494, resultMod)
            End If

            '#86234
            bPriceOnly = win.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(win.D75_SashSplit)
            ' Rule 86234, clause one: an "Even" sash split and a "Sterling" model, both visible.
            ' The window must not be a component part kit, and must be double hung. It must not be
            ' loose combination, glass, grille, jambliner or screen, and must be oversized.
            ' Several of these conditions may already be cached from rule 86231.
            bPriceOnly = bPriceOnly AndAlso win.QV35_Unit_ModelAnswer = "Sterling" AndAlso IsVisible(win.Q35_Unit_Model)
            If bPriceOnly Then
                If win.CFNotSet_IsComponentPartKit Then
                    win.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsComponentPartKit = False
                End If
                bPriceOnly = Not win.CF_IsComponentPartKit
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsDoubleHung Then
                    win.CF_IsDoubleHung = CustomCondition("IsDoubleHung", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsDoubleHung = False
                End If
                ' Unlike the exclusions around it, DoubleHung is a requirement, with no Not.
                bPriceOnly = win.CF_IsDoubleHung
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseCombination Then
                    win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseCombination = False
                End If
                bPriceOnly = Not win.CF_IsLooseCombination
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseGlass Then
                    win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseGlass = False
                End If
                bPriceOnly = Not win.CF_IsLooseGlass
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseGrille Then
                    win.CF_IsLooseGrille = CustomCondition("IsLooseGrille", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseGrille = False
                End If
                bPriceOnly = Not win.CF_IsLooseGrille
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseJambliner Then
                    win.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseJambliner = False
                End If
                bPriceOnly = Not win.CF_IsLooseJambliner
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseScreen Then
                    win.CF_IsLooseScreen = CustomCondition("IsLooseScreen", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseScreen = False
                End If
                bPriceOnly = Not win.CF_IsLooseScreen
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsOversized Then
                    win.CF_IsOversized = CustomCondition("IsOversized", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsOversized = False
                End If
                ' Oversized must be True for the clause to pass, so a standard-size Sterling
                ' window gets no "Sterling" modifier from this clause.
                bPriceOnly = win.CF_IsOversized
            End If
            ' Clause two, tried only if clause one failed, matches clause one except that
            ' IsSingleHung replaces IsDoubleHung. IsSingleHung is checked last, after IsOversized.
            ' For a window that failed clause one only at IsDoubleHung, every check here except
            ' IsSingleHung reads from the cache.
            If Not bPriceOnly Then
                bPriceOnly = win.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(win.D75_SashSplit)
                bPriceOnly = bPriceOnly AndAlso win.QV35_Unit_ModelAnswer = "Sterling" AndAlso IsVisible(win.Q35_Unit_Model)
                If bPriceOnly Then
                    If win.CFNotSet_IsComponentPartKit Then
                        win.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsComponentPartKit = False
                    End If
                    bPriceOnly = Not win.CF_IsComponentPartKit
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseCombination Then
                        win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseCombination = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseCombination
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseGlass
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseGrille Then
                        win.CF_IsLooseGrille = CustomCondition("IsLooseGrille", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGrille = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseGrille
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseJambliner Then
                        win.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseJambliner = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseJambliner
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseScreen Then
                        win.CF_IsLooseScreen = CustomCondition("IsLooseScreen", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseScreen = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseScreen
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsOversized Then
                        win.CF_IsOversized = CustomCondition("IsOversized", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsOversized = False
                    End If
                    bPriceOnly = win.CF_IsOversized
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsSingleHung Then
                        win.CF_IsSingleHung = CustomCondition("IsSingleHung", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsSingleHung = False
                    End If
                    bPriceOnly = win.CF_IsSingleHung
                End If
            End If
            ' Clause three is clause one with the model text "XL Sterling". A window whose model
            ' is "Sterling" fails here at once, before any CustomCondition call.
            If Not bPriceOnly Then
                bPriceOnly = win.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(win.D75_SashSplit)
                bPriceOnly = bPriceOnly AndAlso win.QV35_Unit_ModelAnswer = "XL Sterling" AndAlso IsVisible(win.Q35_Unit_Model)
                If bPriceOnly Then
                    If win.CFNotSet_IsComponentPartKit Then
                        win.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsComponentPartKit = False
                    End If
                    bPriceOnly = Not win.CF_IsComponentPartKit
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsDoubleHung Then
                        win.CF_IsDoubleHung = CustomCondition("IsDoubleHung", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsDoubleHung = False
                    End If
                    bPriceOnly = win.CF_IsDoubleHung
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseCombination Then
                        win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseCombination = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseCombination
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseGlass
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseGrille Then
                        win.CF_IsLooseGrille = CustomCondition("IsLooseGrille", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGrille = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseGrille
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseJambliner Then
                        win.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseJambliner = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseJambliner
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseScreen Then
                        win.CF_IsLooseScreen = CustomCondition("IsLooseScreen", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseScreen = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseScreen
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsOversized Then
                        win.CF_IsOversized = CustomCondition("IsOversized", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsOversized = False
                    End If
                    bPriceOnly = win.CF_IsOversized
                End If
            End If
            ' Clause four is clause two with "XL Sterling". All four clauses together cover
            ' Sterling and XL Sterling windows, each either double hung or single hung, with even
            ' split, oversized, and none of the loose or kit exclusions.
            If Not bPriceOnly Then
                bPriceOnly = win.DV75_SashSplitAnswer = "Even" AndAlso IsVisible(win.D75_SashSplit)
                bPriceOnly = bPriceOnly AndAlso win.QV35_Unit_ModelAnswer = "XL Sterling" AndAlso IsVisible(win.Q35_Unit_Model)
                If bPriceOnly Then
                    If win.CFNotSet_IsComponentPartKit Then
                        win.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsComponentPartKit = False
                    End If
                    bPriceOnly = Not win.CF_IsComponentPartKit
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseCombination Then
                        win.CF_IsLooseCombination = CustomCondition("IsLooseCombination", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseCombination = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseCombination
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseGlass
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseGrille Then
                        win.CF_IsLooseGrille = CustomCondition("IsLooseGrille", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGrille = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseGrille
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseJambliner Then
                        win.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseJambliner = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseJambliner
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseScreen Then
                        win.CF_IsLooseScreen = CustomCondition("IsLooseScreen", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseScreen = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseScreen
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsOversized Then
                        win.CF_IsOversized = CustomCondition("IsOversized", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsOversized = False
                    End If
                    bPriceOnly = win.CF_IsOversized
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsSingleHung Then
                        win.CF_IsSingleHung = CustomCondition("IsSingleHung", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsSingleHung = False
                    End If
                    bPriceOnly = win.CF_IsSingleHung
                End If
            End If
            If bPriceOnly Then
                ' When any of the four clauses matches, the price comes from the named custom
                ' value script for the Sterling add.
                resultPri = CustomValue("ReturnOversizedSterlingAdd", _
                    New CustomPricingValueParam(pmc, m_iPriceBookID))

                resultMod = resultPri

                ' Replaces any earlier "Sterling" value for this window and logs it under rule
                ' 86234 with "=".
                pmc.SetPriceModValue("Sterling", resultPri)

                AddPricingHistory("Sterling", resultPri, iWIndex, , , , "=", 86234, resultMod)
            End If

            '#86237
            bPriceOnly = win.DV75_SashSplitAnswer = "1/3 - 1/3 - 1/30.3333333" AndAlso IsVisible(win.D75_SashSplit)
            ' Rule 86237, clause one: the sash split answer must equal this exact text and be
            ' visible. The window must not be Forgent, loose glass or loose screen, and must be a
            ' picture slider made of vinyl. Any other split answer ends the rule before any custom
            ' condition runs.
            If bPriceOnly Then
                If win.CFNotSet_IsForgent Then
                    win.CF_IsForgent = CustomCondition("IsForgent", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsForgent = False
                End If
                bPriceOnly = Not win.CF_IsForgent
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseGlass Then
                    win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseGlass = False
                End If
                bPriceOnly = Not win.CF_IsLooseGlass
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsLooseScreen Then
                    win.CF_IsLooseScreen = CustomCondition("IsLooseScreen", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsLooseScreen = False
                End If
                bPriceOnly = Not win.CF_IsLooseScreen
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsPictureSlider Then
                    win.CF_IsPictureSlider = CustomCondition("IsPictureSlider", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsPictureSlider = False
                End If
                ' IsPictureSlider is a requirement here. Clause two below puts IsTripleSlider in
                ' its place.
                bPriceOnly = win.CF_IsPictureSlider
            End If
            If bPriceOnly Then
                If win.CFNotSet_IsVinyl Then
                    win.CF_IsVinyl = CustomCondition("IsVinyl", _
                        New CustomPricingConditionParam(pmc, m_iPriceBookID))
                    win.CFNotSet_IsVinyl = False
                End If
                bPriceOnly = win.CF_IsVinyl
            End If
            ' Clause two, tried only if clause one failed, uses the same split text and exclusions
            ' but needs a triple slider. It still needs vinyl. The Forgent, glass and screen
            ' results cached in clause one are reused.
            If Not bPriceOnly Then
                bPriceOnly = win.DV75_SashSplitAnswer = "1/3 - 1/3 - 1/30.3333333" AndAlso IsVisible(win.D75_SashSplit)
                If bPriceOnly Then
                    If win.CFNotSet_IsForgent Then
                        win.CF_IsForgent = CustomCondition("IsForgent", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsForgent = False
                    End If
                    bPriceOnly = Not win.CF_IsForgent
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseGlass Then
                        win.CF_IsLooseGlass = CustomCondition("IsLooseGlass", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseGlass = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseGlass
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsLooseScreen Then
                        win.CF_IsLooseScreen = CustomCondition("IsLooseScreen", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsLooseScreen = False
                    End If
                    bPriceOnly = Not win.CF_IsLooseScreen
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsTripleSlider Then
                        win.CF_IsTripleSlider = CustomCondition("IsTripleSlider", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsTripleSlider = False
                    End If
                    bPriceOnly = win.CF_IsTripleSlider
                End If
                If bPriceOnly Then
                    If win.CFNotSet_IsVinyl Then
                        win.CF_IsVinyl = CustomCondition("IsVinyl", _
                            New CustomPricingConditionParam(pmc, m_iPriceBookID))
                        win.CFNotSet_IsVinyl = False
                    End If
                    bPriceOnly = win.CF_IsVinyl
                End If
            End If
            If bPriceOnly Then
                ' Both clauses of rule 86237 price from the same list. The part key is the
                ' window's pricing lookup answer, and the sub key is empty.
                sPart = win.QV16_Unit_PricingLookupAnswer
                sSub = String.Empty
                sPL = "TSL Equal Sash - vinyl"

                resultPri = CType(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sPL, "0", sPart, sSub, m_iPriceBookID)

                resultMod = resultPri

                ' Sets "Equal Sash", replacing any earlier value. It is the last rule applied to
                ' this window before the loop moves to the next index.
                pmc.SetPriceModValue("Equal Sash", resultPri)

                AddPricingHistory("Equal Sash", resultPri, iWIndex, , , , "=", 86237, resultMod)
            End If

        Next iWIndex
    End Sub
#End Region

End Class
