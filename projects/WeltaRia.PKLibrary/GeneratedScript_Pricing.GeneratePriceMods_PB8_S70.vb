' For each window in a price calculation, this decides whether a non-standard size charge applies
' and, if so, adds that charge to the window's "Non-Standard Size" price modification and records
' it in the pricing history. The decision is made by twelve ordered groups of tests joined by OR.
' Each group is a chain of AND tests that stops at the first false one, and a later group is tried
' only when every earlier group has failed. Custom conditions come from CustomCondition and are
' cached on the window info through a flag pair, so a condition used by several groups is
' evaluated at most once per window in this pass. The charge amount comes from CustomValue and is
' written back through the PriceModContainer that m_lUnitPriceMods holds at the window's index.
Imports WeltaRia.AVSAWrapping

Imports System.Uri

Imports System.Runtime.InteropServices.Marshal
Imports System.Math

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Generated Price Code"


        ''' <summary>
        ''' Receives parallel arrays indexed by window position. iWindowCount sets how many windows
        ''' are priced, and iWindowsetCount sets how many lWsInfos entries are searched. lWinInfos,
        ''' lGaInfos and m_lUnitPriceMods must each have at least iWindowCount entries, or the
        ''' indexing below throws. With an iWindowCount of zero the loop body never runs and nothing
        ''' is priced.
        ''' </summary>
        <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S70(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    '!!! Across V27.0 and V30, this routine was cloned to allow for multiple 'versions' of a Price Book to exist and no longer confuse the PK Compiler
    ' which seemed to not always JIT the proper version of the PB in PK Caching

    ' (War Story: Really strange... Running this subroutine
    ' (or any other subroutine) called from GeneratePriceMods() (running in Real Time
    ' Pricing) and using the Visual Basic debugger "Stepin" command
    ' causes all variables in this scope and any higher scope to be unavailable.  The
    ' Visual Basic debugger claims they don't exist in the current scope. But "Stepin"
    ' has to step into this routine for the problem to occur. Variables set with "Stepin"
    ' can be accessed in the Immediate window.  But variables not set with "Stepin"
    ' cannot be accessed -- not even in the Immediate window. I tested this in GV5.
    ' I haven't checked this in GV3.  Set 5/28/10 - 002.34)
        Dim fBaseCost, fOverrideCost As Single
        ' Grille application info for the current window, read from lGaInfos at the same index as
        ' the window.
        Dim oGa As GrilleAppInfo_PB8
        ' Running result of the condition tests, reused by every group. Inside a group it goes
        ' False at the first failed test. Between groups, "If Not bCF_" decides whether the next
        ' group is tried, so its value after the last group is the OR of all twelve groups.
        Dim bCF_ As Boolean
        ' Price modifications for the current window. It is passed to every CustomCondition and
        ' CustomValue call for this window, and the charge is accumulated into it.
        Dim oUnitPriceModContainer As PriceModContainer
        ' Holds the window's answers and its cached condition fields; the CF_ and CFNotSet_
        ' members on it are both read and written below.
        Dim windowInfo As WindowInfo_PB8
        ' Starts as Nothing and is not reset per window, so when no window set contains a window
        ' it keeps the set found for the previous window.
        Dim wsInfo As WindowSetInfo_PB8 = Nothing

        ' Windows are handled one at a time by index. Each iteration writes only to its own window
        ' info and its own price modification container.
        For windowInfo_Loop As Integer = 0 To iWindowCount - 1
            ' m_lUnitPriceMods is indexed by the same window position as lWinInfos and lGaInfos,
            ' so these collections must stay in the same order. Otherwise conditions would be
            ' evaluated, and the charge written, against another window's container.
            oUnitPriceModContainer = m_lUnitPriceMods(windowInfo_Loop)
            windowInfo = lWinInfos(windowInfo_Loop)
            oGa = lGaInfos(windowInfo_Loop)

            ' Linear search for the first window set whose Windows collection contains this
            ' window's oWindow. Exit For keeps the first match if a window were listed in more
            ' than one set.
            For wsInfo_Loop As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(wsInfo_Loop).windowSet.Windows.Contains(windowInfo.oWindow) Then
                    wsInfo = lWsInfos(wsInfo_Loop)
                    Exit For
                End If
            Next

            ' Group 1 requires: nominal size not "Oversized", not vinyl, casement, custom size
            ' unit, not special radius, not special geo stat, and not formula based. A window
            ' whose answer is exactly "Oversized" fails here at once, without any CustomCondition
            ' call.
            bCF_ = windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCF_ Then
                ' Lazy cache pattern used for every custom condition below. While the CFNotSet_
                ' flag is True, the condition has not been evaluated. CustomCondition is then
                ' called with this window's container and the price book id, the answer is stored
                ' in the matching CF_ field, and the flag is cleared. Later groups read the CF_
                ' field directly, and clearing the flag is what prevents a second call.
                If windowInfo.CFNotSet_IsVinyl Then
                    windowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                    windowInfo.CFNotSet_IsVinyl = False
                End If
                ' Negated test: the group continues only when IsVinyl is False. Polarity differs
                ' between groups. IsFrenchCSpricedAsCS, for example, must be False in groups 2 to
                ' 4 but True in groups 5 and 12, so copy the Not carefully when editing.
                bCF_ = Not windowInfo.CF_IsVinyl
            End If
            If bCF_ Then
                If windowInfo.CFNotSet_IsCasement Then
                    windowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                    windowInfo.CFNotSet_IsCasement = False
                End If
                ' Casement must be True here, unlike the vinyl test before it. Each test
                ' overwrites bCF_ only when the previous one passed, so the first False ends the
                ' group.
                bCF_ = windowInfo.CF_IsCasement
            End If
            If bCF_ Then
                If windowInfo.CFNotSet_IsCustomSizeUnit Then
                    windowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                    windowInfo.CFNotSet_IsCustomSizeUnit = False
                End If
                bCF_ = windowInfo.CF_IsCustomSizeUnit
            End If
            If bCF_ Then
                If windowInfo.CFNotSet_IsSpecialRadius Then
                    windowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                    windowInfo.CFNotSet_IsSpecialRadius = False
                End If
                bCF_ = Not windowInfo.CF_IsSpecialRadius
            End If
            If bCF_ Then
                If windowInfo.CFNotSet_IsSpecialGeoStat Then
                    windowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                    windowInfo.CFNotSet_IsSpecialGeoStat = False
                End If
                bCF_ = Not windowInfo.CF_IsSpecialGeoStat
            End If
            If bCF_ Then
                ' UseFormulaBasedPricing is the last test of every group and must be False for any
                ' group to pass. A window priced by formula therefore never receives this charge
                ' from this routine.
                If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                    windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                    windowInfo.CFNotSet_UseFormulaBasedPricing = False
                End If
                bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
            End If
            ' Groups 2 to 4 are identical except for the iCustomSizing value they require (2, 3
            ' and 4). Each also needs iPType equal to 23 and a nominal size other than
            ' "Oversized". The chain then requires: not vinyl, not inswing French casement, not
            ' special radius, not IsFrenchCSpricedAsCS, and not formula based.
            If Not bCF_ Then
                ' AndAlso short-circuits, so when iPType is not 23 the size answer is never
                ' compared and this group makes no CustomCondition calls. For example, iPType 23
                ' with iCustomSizing 3 fails here, and the next block gives group 3 its chance.
                bCF_ = windowInfo.iPType = 23 AndAlso windowInfo.iCustomSizing = 2 AndAlso windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCF_ Then
                    If windowInfo.CFNotSet_IsVinyl Then
                        windowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCF_ = Not windowInfo.CF_IsVinyl
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsInswingFrenchCasement Then
                        windowInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bCF_ = Not windowInfo.CF_IsInswingFrenchCasement
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialRadius Then
                        windowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialRadius
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        windowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bCF_ = Not windowInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' Group 3 is the same chain with iCustomSizing 3. Conditions already cached by groups
            ' 1 or 2, such as IsVinyl or IsSpecialRadius, are read from their CF_ fields here
            ' without another CustomCondition call.
            If Not bCF_ Then
                bCF_ = windowInfo.iPType = 23 AndAlso windowInfo.iCustomSizing = 3 AndAlso windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCF_ Then
                    If windowInfo.CFNotSet_IsVinyl Then
                        windowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCF_ = Not windowInfo.CF_IsVinyl
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsInswingFrenchCasement Then
                        windowInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bCF_ = Not windowInfo.CF_IsInswingFrenchCasement
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialRadius Then
                        windowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialRadius
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        windowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bCF_ = Not windowInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' Group 4 is the same chain for iCustomSizing 4. The three sizing values are mutually
            ' exclusive, so for a given window at most one of groups 2 to 4 gets past its first
            ' test.
            If Not bCF_ Then
                bCF_ = windowInfo.iPType = 23 AndAlso windowInfo.iCustomSizing = 4 AndAlso windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCF_ Then
                    If windowInfo.CFNotSet_IsVinyl Then
                        windowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCF_ = Not windowInfo.CF_IsVinyl
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsInswingFrenchCasement Then
                        windowInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bCF_ = Not windowInfo.CF_IsInswingFrenchCasement
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialRadius Then
                        windowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialRadius
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        windowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bCF_ = Not windowInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' Group 5 has no nominal size test. It requires: the frame width field is visible and
            ' its value is not 60, 40, 48 or 72; French casement; custom size unit;
            ' IsFrenchCSpricedAsCS True; and not formula based.
            If Not bCF_ Then
                ' Each of the four width tests repeats the IsVisible check, so a hidden
                ' D19_FrameWidthFree fails the group at the first test. Worked case:
                ' DV19_FrameWidthValue 36 with the field visible passes all four width tests. A
                ' value of 48 passes the 60 and 40 tests and fails at the third.
                bCF_ = windowInfo.DV19_FrameWidthValue <> 60 AndAlso IsVisible(windowInfo.D19_FrameWidthFree)
                If bCF_ Then
                    bCF_ = windowInfo.DV19_FrameWidthValue <> 40 AndAlso IsVisible(windowInfo.D19_FrameWidthFree)
                End If
                If bCF_ Then
                    bCF_ = windowInfo.DV19_FrameWidthValue <> 48 AndAlso IsVisible(windowInfo.D19_FrameWidthFree)
                End If
                If bCF_ Then
                    bCF_ = windowInfo.DV19_FrameWidthValue <> 72 AndAlso IsVisible(windowInfo.D19_FrameWidthFree)
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsFrenchCasement Then
                        windowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bCF_ = windowInfo.CF_IsFrenchCasement
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCustomSizeUnit Then
                        windowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCF_ = windowInfo.CF_IsCustomSizeUnit
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        windowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bCF_ = windowInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' Groups 6 to 10 share one shape: not "Oversized", not vinyl, one unit style that must
            ' be True, custom size unit True, not special radius, not special geo stat, then not
            ' formula based. The styles are awning, casement awning transom, casement awning
            ' picture, casement bay and casement bow. Bay and bow add a negated standard size test
            ' just before the formula test.
            If Not bCF_ Then
                bCF_ = windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCF_ Then
                    If windowInfo.CFNotSet_IsVinyl Then
                        windowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCF_ = Not windowInfo.CF_IsVinyl
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsAwning Then
                        windowInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsAwning = False
                    End If
                    ' The style test requires IsAwning to be True, so a non-awning window leaves
                    ' this group at this step.
                    bCF_ = windowInfo.CF_IsAwning
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCustomSizeUnit Then
                        windowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCF_ = windowInfo.CF_IsCustomSizeUnit
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialRadius Then
                        windowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialRadius
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialGeoStat Then
                        windowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialGeoStat
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' Group 7 has the same shape as group 6, with IsCasementAwningTransom as the required
            ' style.
            If Not bCF_ Then
                bCF_ = windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCF_ Then
                    If windowInfo.CFNotSet_IsVinyl Then
                        windowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCF_ = Not windowInfo.CF_IsVinyl
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCasementAwningTransom Then
                        windowInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCasementAwningTransom = False
                    End If
                    bCF_ = windowInfo.CF_IsCasementAwningTransom
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCustomSizeUnit Then
                        windowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCF_ = windowInfo.CF_IsCustomSizeUnit
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialRadius Then
                        windowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialRadius
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialGeoStat Then
                        windowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialGeoStat
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' Group 8 has the same shape, with IsCasementAwningPicture as the required style.
            If Not bCF_ Then
                bCF_ = windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCF_ Then
                    If windowInfo.CFNotSet_IsVinyl Then
                        windowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCF_ = Not windowInfo.CF_IsVinyl
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCasementAwningPicture Then
                        windowInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCasementAwningPicture = False
                    End If
                    bCF_ = windowInfo.CF_IsCasementAwningPicture
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCustomSizeUnit Then
                        windowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCF_ = windowInfo.CF_IsCustomSizeUnit
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialRadius Then
                        windowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialRadius
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialGeoStat Then
                        windowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialGeoStat
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' Group 9 has the same shape, with IsCasementBay as the style, plus a check that the
            ' unit is not a standard size bay before the formula test.
            If Not bCF_ Then
                bCF_ = windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCF_ Then
                    If windowInfo.CFNotSet_IsVinyl Then
                        windowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCF_ = Not windowInfo.CF_IsVinyl
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCasementBay Then
                        windowInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCasementBay = False
                    End If
                    bCF_ = windowInfo.CF_IsCasementBay
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCustomSizeUnit Then
                        windowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCF_ = windowInfo.CF_IsCustomSizeUnit
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialRadius Then
                        windowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialRadius
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialGeoStat Then
                        windowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialGeoStat
                End If
                ' A custom size bay counts only when IsStandardSizeBay is False. This test follows
                ' the radius and geo stat tests, so IsStandardSizeBay is evaluated only for
                ' windows that passed all of them.
                If bCF_ Then
                    If windowInfo.CFNotSet_IsStandardSizeBay Then
                        windowInfo.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardSizeBay = False
                    End If
                    bCF_ = Not windowInfo.CF_IsStandardSizeBay
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' Group 10 has the same shape as group 9, with IsCasementBow and IsStandardSizeBow in
            ' place of the bay conditions.
            If Not bCF_ Then
                bCF_ = windowInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCF_ Then
                    If windowInfo.CFNotSet_IsVinyl Then
                        windowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsVinyl = False
                    End If
                    bCF_ = Not windowInfo.CF_IsVinyl
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCasementBow Then
                        windowInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCasementBow = False
                    End If
                    bCF_ = windowInfo.CF_IsCasementBow
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCustomSizeUnit Then
                        windowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCF_ = windowInfo.CF_IsCustomSizeUnit
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialRadius Then
                        windowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialRadius
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialGeoStat Then
                        windowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialGeoStat
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsStandardSizeBow Then
                        windowInfo.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsStandardSizeBow = False
                    End If
                    bCF_ = Not windowInfo.CF_IsStandardSizeBow
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' Group 11 has no nominal size test, so together with groups 5 and 12 it lets an
            ' "Oversized" window still get the charge. It requires: not vinyl, casement, custom
            ' size unit, not special radius, not special geo stat, IsOversizedCsPricedAsPicture
            ' True, and not formula based.
            If Not bCF_ Then
                ' This vinyl lookup sits outside any "If bCF_". bCF_ is False on entry, so this
                ' test starts the chain itself.
                If windowInfo.CFNotSet_IsVinyl Then
                    windowInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                    windowInfo.CFNotSet_IsVinyl = False
                End If
                bCF_ = Not windowInfo.CF_IsVinyl
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCasement Then
                        windowInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCasement = False
                    End If
                    bCF_ = windowInfo.CF_IsCasement
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCustomSizeUnit Then
                        windowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCF_ = windowInfo.CF_IsCustomSizeUnit
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialRadius Then
                        windowInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialRadius
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsSpecialGeoStat Then
                        windowInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bCF_ = Not windowInfo.CF_IsSpecialGeoStat
                End If
                ' IsOversizedCsPricedAsPicture must be True. It is the last custom condition
                ' before the formula test, so windows that failed earlier tests never trigger this
                ' call.
                If bCF_ Then
                    If windowInfo.CFNotSet_IsOversizedCsPricedAsPicture Then
                        windowInfo.CF_IsOversizedCsPricedAsPicture = CustomCondition("IsOversizedCsPricedAsPicture", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsOversizedCsPricedAsPicture = False
                    End If
                    bCF_ = windowInfo.CF_IsOversizedCsPricedAsPicture
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' Group 12 mirrors group 5 but uses frame height. It requires: D27_FrameHeightFree is
            ' visible and its value is neither 66 nor 72; French casement; custom size unit;
            ' IsFrenchCSpricedAsCS True; and not formula based. For example, a height of 66 fails
            ' at once, while 70 with the field visible moves on to the French casement test.
            If Not bCF_ Then
                bCF_ = windowInfo.DV27_FrameHeightValue <> 66 AndAlso IsVisible(windowInfo.D27_FrameHeightFree)
                If bCF_ Then
                    bCF_ = windowInfo.DV27_FrameHeightValue <> 72 AndAlso IsVisible(windowInfo.D27_FrameHeightFree)
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsFrenchCasement Then
                        windowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bCF_ = windowInfo.CF_IsFrenchCasement
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsCustomSizeUnit Then
                        windowInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCF_ = windowInfo.CF_IsCustomSizeUnit
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        windowInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bCF_ = windowInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bCF_ Then
                    If windowInfo.CFNotSet_UseFormulaBasedPricing Then
                        windowInfo.CF_UseFormulaBasedPricing = CustomCondition("UseFormulaBasedPricing", New CustomPricingConditionParam(oUnitPriceModContainer, m_iPriceBookID))
                        windowInfo.CFNotSet_UseFormulaBasedPricing = False
                    End If
                    bCF_ = Not windowInfo.CF_UseFormulaBasedPricing
                End If
            End If
            ' bCF_ is True here only if some group passed every one of its tests. Otherwise the
            ' window's "Non-Standard Size" modification is left unchanged.
            If bCF_ Then
                ' The charge is whatever the custom value routine returns for this window's
                ' container and price book. It replaces any value left in fOverrideCost by an
                ' earlier window.
                fOverrideCost = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(oUnitPriceModContainer, m_iPriceBookID))
                ' The raw charge is kept as fBaseCost for the history entry before it is added to
                ' the existing modification.
                fBaseCost = fOverrideCost
                ' The charge is added to, not substituted for, any "Non-Standard Size" value
                ' already on the container. Example: a returned charge of 25 with an existing
                ' modification of 10 gives fOverrideCost 35. That total is stored back and logged
                ' with a base cost of 25. Running this routine twice over the same containers adds
                ' the charge twice.
                fOverrideCost += oUnitPriceModContainer.GetPriceModValue("Non-Standard Size")
                oUnitPriceModContainer.SetPriceModValue("Non-Standard Size", fOverrideCost)
                ' Records the accumulated total, the window index, the "+" operator and the raw
                ' base charge. The remaining arguments are fixed values passed as written.
                AddPricingHistory("Non-Standard Size", fOverrideCost, CInt(windowInfo_Loop), -1, CType(-1, SubUnitTypes), -1, "+", 87262, fBaseCost, False)
            End If
        Next


    End Sub

#End Region

End Class
