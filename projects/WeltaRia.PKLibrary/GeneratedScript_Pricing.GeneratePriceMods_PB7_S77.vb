' Decides, window by window, whether each window gets a "Stationary Screen" price modification,
' and records it when it does. For each window index the method runs a chain of sixteen
' alternative rule groups. Each group is an AND of tests on the window's answers and on named
' custom conditions. The groups are ORed by running each one only while the shared flag bCF is
' still False. Custom condition results are cached on the window info object through paired
' CFNotSet_ and CF_ members, so each named condition is asked at most once per window in this
' method, however many groups use it. When any group passes, a value from CustomValue is negated,
' stored on the window's price mod container and written to the pricing history.
Imports WeltaRia.DataAccess

Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing

#Region "Generated Script - GeneratePriceMods_PB7_S77"
    ''' <summary>
    ''' Walks window indexes 0 to iWindowCount - 1 and pairs each one with m_lUnitPriceMods,
    ''' lWinInfos and lGaInfos at the same index, so each of those must hold at least iWindowCount
    ''' entries or the indexing throws. With an iWindowCount of zero the loop body never runs and
    ''' nothing is priced. There is no return value: the outcome for each window is written to that
    ''' window's price mod container and to the pricing history.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S77(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())
        ' Both are assigned only inside the final block for a qualifying window and are
        ' overwritten for the next qualifying one, so their values matter only within that block.
        Dim sglPercent, sglPrice As Single
        Dim oWs As WindowSetInfo_PB7 = Nothing
        ' Starting at 0 makes the loop cover every window index from the first.
        Dim iCurrentMullionStart As Integer = 0
        ' The decision for one window uses nothing computed for another; the CF_ cache fields it
        ' fills live on that window's own info object.
        For iWin As Integer = iCurrentMullionStart To iWindowCount - 1
            ' The container is the target of the final SetPriceModValue. Together with
            ' m_iPriceBookID, it is also passed into every CustomCondition and CustomValue call
            ' made for this window.
            Dim oPriceModContainer As NonCS_Pricing.PriceModContainer = m_lUnitPriceMods(iWin)
            ' oWin carries both the answers tested below (QV35_Unit_ModelAnswer,
            ' QV17_Unit_NominalSizeAnswer) and the CFNotSet_/CF_ cache pairs that the groups read
            ' and fill.
            Dim oWin = lWinInfos(iWin)
            Dim oGa = lGaInfos(iWin)
            '/* Must reference window's windowset object for CF functions*/
            For s = 0 To iWindowsetCount - 1
                ' Scans windowsets in index order and keeps the first one whose Windows collection
                ' contains this window; Exit For stops the scan at that first match.
                If lWsInfos(s).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWs = lWsInfos(s)
                    Exit For
                End If
            Next
            ' bCF is the single flag for the whole decision. Inside a group it carries the running
            ' AND of that group's tests. Between groups, a True value skips every later group, so
            ' the groups act as an OR and the first passing group settles the result.
            Dim bCF As Boolean
            ' Group 1 gate: the model answer must not be "Push Out", and Q35_Unit_Model must be
            ' visible. OrElse means IsVisible is not called when the answer is already "Push Out".
            ' Example: answer "Replacement" with a visible question gives bCF True, and the
            ' casement tests follow.
            If oWin.QV35_Unit_ModelAnswer = "Push Out" OrElse Not IsVisible(oWin.Q35_Unit_Model) Then
                bCF = False
            Else bCF = True
            End If
            ' From here on, each test runs only while bCF is still True. The first failing test
            ' ends the group, and later conditions in it are neither evaluated nor cached.
            If bCF Then
                ' Lazy cache: while the CFNotSet_ flag is set, CustomCondition is asked once, its
                ' answer is stored in CF_IsCasement and the flag is cleared. Later groups that
                ' test IsCasement then read the stored value instead of calling again. Clearing
                ' the flag after storing is what limits the call to one per window.
                If oWin.CFNotSet_IsCasement Then
                    oWin.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsCasement = False
                End If
                ' Group 1 requires a casement; if the cached answer is False, the rest of this
                ' group is skipped.
                bCF = oWin.CF_IsCasement
            End If
            If bCF Then
                ' Same cache pattern; the name string passed to CustomCondition matches the CF_
                ' field it fills, which must stay true when a condition is added or renamed.
                ' IsSpecialGeoStat and IsStandardVinylSegHead are tested only by groups 1 and 15,
                ' both times as exclusions.
                If oWin.CFNotSet_IsSpecialGeoStat Then
                    oWin.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsSpecialGeoStat = False
                End If
                ' A negated test passes when the condition is False. Here a window with
                ' CF_IsSpecialGeoStat True fails group 1.
                bCF = Not oWin.CF_IsSpecialGeoStat
            End If
            If bCF Then
                If oWin.CFNotSet_IsStandardVinylSegHead Then
                    oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsStandardVinylSegHead = False
                End If
                bCF = Not oWin.CF_IsStandardVinylSegHead
            End If
            If bCF Then
                ' Unlike the exclusions around it, IsSubUnitIncludedFrame must be True, and every
                ' one of the sixteen groups requires it. A window for which it is False can never
                ' receive this price mod.
                If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                    oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCF = oWin.CF_IsSubUnitIncludedFrame
            End If
            If bCF Then
                ' VistaLuxe is excluded by every group, so a window whose CF_IsVistaLuxe is True
                ' never qualifies, whichever group it reaches.
                If oWin.CFNotSet_IsVistaLuxe Then
                    oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsVistaLuxe = False
                End If
                bCF = Not oWin.CF_IsVistaLuxe
            End If
            If bCF Then
                ' Vivante is excluded by twelve of the sixteen groups. Groups 2, 8, 10 and 11 do
                ' not test it, so a Vivante window can still qualify through one of those.
                If oWin.CFNotSet_IsVivante Then
                    oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsVivante = False
                End If
                ' If group 1 ends with bCF True, every remaining group is skipped and the window
                ' goes straight to the price step.
                bCF = Not oWin.CF_IsVivante
            End If
            ' Group 2 runs only when group 1 failed. It reuses group 1's model gate, then needs
            ' IsCasementBow and a sub unit included frame and excludes VistaLuxe, with no Vivante
            ' test.
            If Not bCF Then
                ' The gate reassigns bCF from group 1's False result. Without this reassignment
                ' the group could never start True.
                If oWin.QV35_Unit_ModelAnswer = "Push Out" OrElse Not IsVisible(oWin.Q35_Unit_Model) Then
                    bCF = False
                Else bCF = True
                End If
                ' The answer check runs before any CustomCondition call, so a failed gate costs no
                ' condition evaluation.
                If bCF Then
                    If oWin.CFNotSet_IsCasementBow Then
                        oWin.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsCasementBow = False
                    End If
                    bCF = oWin.CF_IsCasementBow
                End If
                If bCF Then
                    ' If an earlier group already reached this test for the window, its flag is
                    ' cleared and the cached CF_ value is reused with no new CustomCondition call.
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
            End If
            ' Group 3 uses the same not-"Push Out" gate, then needs an awning that is not
            ' IsOversizedAwnPricedAsPicture, with a sub unit included frame, and excludes vinyl,
            ' VistaLuxe and Vivante.
            If Not bCF Then
                If oWin.QV35_Unit_ModelAnswer = "Push Out" OrElse Not IsVisible(oWin.Q35_Unit_Model) Then
                    bCF = False
                Else bCF = True
                End If
                If bCF Then
                    If oWin.CFNotSet_IsAwning Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    bCF = oWin.CF_IsAwning
                End If
                If bCF Then
                    ' IsOversizedAwnPricedAsPicture is tested only by groups 3 and 16, both times
                    ' as an exclusion.
                    If oWin.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWin.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bCF = Not oWin.CF_IsOversizedAwnPricedAsPicture
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    ' Groups 3 to 7 and 16 exclude vinyl here; group 14 below reads the same
                    ' cached value but requires it to be True.
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bCF = Not oWin.CF_IsVinyl
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            ' Groups 4 to 7 have no model gate. Each starts from an exact match of the nominal
            ' size answer, then runs the same awning, frame, non-vinyl, non-VistaLuxe and
            ' non-Vivante tests. Example: "2-6x4-0" makes bCF True here, while "3-0x4-0" makes it
            ' False and leaves the decision to group 5.
            If Not bCF Then
                ' The comparison result goes straight into bCF, so a size that does not match ends
                ' this group without any CustomCondition call.
                bCF = oWin.QV17_Unit_NominalSizeAnswer = "2-6x4-0"
                If bCF Then
                    ' IsAwning is shared by groups 3 to 7, 12, 14 and 16. Whichever of them
                    ' reaches it first makes the one CustomCondition call, and the rest read the
                    ' cache.
                    If oWin.CFNotSet_IsAwning Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    bCF = oWin.CF_IsAwning
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bCF = Not oWin.CF_IsVinyl
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            If Not bCF Then
                ' Group 5 repeats group 4's tests for the exact size answer "3-0x4-0".
                bCF = oWin.QV17_Unit_NominalSizeAnswer = "3-0x4-0"
                If bCF Then
                    If oWin.CFNotSet_IsAwning Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    bCF = oWin.CF_IsAwning
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bCF = Not oWin.CF_IsVinyl
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            If Not bCF Then
                ' Group 6 repeats group 4's tests for the exact size answer "3-6x4-0".
                bCF = oWin.QV17_Unit_NominalSizeAnswer = "3-6x4-0"
                If bCF Then
                    If oWin.CFNotSet_IsAwning Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    bCF = oWin.CF_IsAwning
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bCF = Not oWin.CF_IsVinyl
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            If Not bCF Then
                ' Group 7 repeats group 4's tests for the exact size answer "4-0x4-0". A size that
                ' matches none of the four strings leaves groups 4 to 7 all False.
                bCF = oWin.QV17_Unit_NominalSizeAnswer = "4-0x4-0"
                If bCF Then
                    If oWin.CFNotSet_IsAwning Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    bCF = oWin.CF_IsAwning
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bCF = Not oWin.CF_IsVinyl
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            ' Group 8 has no model or size gate and starts directly from the cached
            ' IsInswingCasement result. It then excludes oversized units, needs a sub unit
            ' included frame and excludes VistaLuxe, with no Vivante test.
            If Not bCF Then
                If oWin.CFNotSet_IsInswingCasement Then
                    oWin.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsInswingCasement = False
                End If
                ' Assigning the cached value to bCF replaces the False left by earlier groups. A
                ' False here skips the rest of group 8.
                bCF = oWin.CF_IsInswingCasement
                If bCF Then
                    ' IsOversized is shared by groups 8, 9, 10 and 14, all as an exclusion. The
                    ' first of them to reach it makes the CustomCondition call.
                    If oWin.CFNotSet_IsOversized Then
                        oWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsOversized = False
                    End If
                    bCF = Not oWin.CF_IsOversized
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
            End If
            ' Group 9 needs a French casement that is not oversized, with a sub unit included
            ' frame, and excludes VistaLuxe and Vivante.
            If Not bCF Then
                If oWin.CFNotSet_IsFrenchCasement Then
                    oWin.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsFrenchCasement = False
                End If
                bCF = oWin.CF_IsFrenchCasement
                If bCF Then
                    If oWin.CFNotSet_IsOversized Then
                        oWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsOversized = False
                    End If
                    bCF = Not oWin.CF_IsOversized
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            ' Group 10 mirrors group 8 for IsInswingFrenchCasement, again without a Vivante test.
            If Not bCF Then
                If oWin.CFNotSet_IsInswingFrenchCasement Then
                    oWin.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                    oWin.CFNotSet_IsInswingFrenchCasement = False
                End If
                bCF = oWin.CF_IsInswingFrenchCasement
                If bCF Then
                    If oWin.CFNotSet_IsOversized Then
                        oWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsOversized = False
                    End If
                    bCF = Not oWin.CF_IsOversized
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
            End If
            ' Group 11 uses the not-"Push Out" gate, then needs a casement bay with a sub unit
            ' included frame and excludes VistaLuxe; it has no Vivante test.
            If Not bCF Then
                If oWin.QV35_Unit_ModelAnswer = "Push Out" OrElse Not IsVisible(oWin.Q35_Unit_Model) Then
                    bCF = False
                Else bCF = True
                End If
                If bCF Then
                    If oWin.CFNotSet_IsCasementBay Then
                        oWin.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsCasementBay = False
                    End If
                    bCF = oWin.CF_IsCasementBay
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
            End If
            ' Groups 12 and 13 use a different gate: the model answer must equal "Replacement" and
            ' the question must be visible. Example: the answer "Push Out" makes the inequality
            ' True, so bCF is False and the group ends at once.
            If Not bCF Then
                If oWin.QV35_Unit_ModelAnswer <> "Replacement" OrElse Not IsVisible(oWin.Q35_Unit_Model) Then
                    bCF = False
                Else bCF = True
                End If
                If bCF Then
                    If oWin.CFNotSet_IsAwning Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    bCF = oWin.CF_IsAwning
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            ' Group 13 applies the "Replacement" gate to a casement with a sub unit included frame
            ' and excludes VistaLuxe and Vivante.
            If Not bCF Then
                If oWin.QV35_Unit_ModelAnswer <> "Replacement" OrElse Not IsVisible(oWin.Q35_Unit_Model) Then
                    bCF = False
                Else bCF = True
                End If
                If bCF Then
                    If oWin.CFNotSet_IsCasement Then
                        oWin.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsCasement = False
                    End If
                    bCF = oWin.CF_IsCasement
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            ' Group 14 uses the not-"Push Out" gate and needs an awning that is not oversized,
            ' with a sub unit included frame, before its vinyl test.
            If Not bCF Then
                If oWin.QV35_Unit_ModelAnswer = "Push Out" OrElse Not IsVisible(oWin.Q35_Unit_Model) Then
                    bCF = False
                Else bCF = True
                End If
                If bCF Then
                    If oWin.CFNotSet_IsAwning Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    bCF = oWin.CF_IsAwning
                End If
                If bCF Then
                    If oWin.CFNotSet_IsOversized Then
                        oWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsOversized = False
                    End If
                    bCF = Not oWin.CF_IsOversized
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    ' Here CF_IsVinyl must be True, the reverse of groups 3 to 7 and 16. Because
                    ' one cached value serves both senses, a window whose vinyl condition is True
                    ' can pass only this group among those that test vinyl.
                    bCF = oWin.CF_IsVinyl
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            ' Groups 15 and 16 need the model answer to be exactly "Push Out" with a visible
            ' question, the complement of the gate in groups 1 to 3, 11 and 14. Group 15 repeats
            ' group 1's casement tests under this gate.
            If Not bCF Then
                If oWin.QV35_Unit_ModelAnswer <> "Push Out" OrElse Not IsVisible(oWin.Q35_Unit_Model) Then
                    bCF = False
                Else bCF = True
                End If
                If bCF Then
                    If oWin.CFNotSet_IsCasement Then
                        oWin.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsCasement = False
                    End If
                    bCF = oWin.CF_IsCasement
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSpecialGeoStat Then
                        oWin.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSpecialGeoStat = False
                    End If
                    bCF = Not oWin.CF_IsSpecialGeoStat
                End If
                If bCF Then
                    If oWin.CFNotSet_IsStandardVinylSegHead Then
                        oWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsStandardVinylSegHead = False
                    End If
                    bCF = Not oWin.CF_IsStandardVinylSegHead
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            ' Group 16 is the last chance: it repeats group 3's awning tests under the "Push Out"
            ' gate. If it fails, bCF stays False and the window is left without this mod.
            If Not bCF Then
                If oWin.QV35_Unit_ModelAnswer <> "Push Out" OrElse Not IsVisible(oWin.Q35_Unit_Model) Then
                    bCF = False
                Else bCF = True
                End If
                If bCF Then
                    If oWin.CFNotSet_IsAwning Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    bCF = oWin.CF_IsAwning
                End If
                If bCF Then
                    If oWin.CFNotSet_IsOversizedAwnPricedAsPicture Then
                        oWin.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsOversizedAwnPricedAsPicture = False
                    End If
                    bCF = Not oWin.CF_IsOversizedAwnPricedAsPicture
                End If
                If bCF Then
                    If oWin.CFNotSet_IsSubUnitIncludedFrame Then
                        oWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCF = oWin.CF_IsSubUnitIncludedFrame
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVinyl Then
                        oWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVinyl = False
                    End If
                    bCF = Not oWin.CF_IsVinyl
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVistaLuxe Then
                        oWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVistaLuxe = False
                    End If
                    bCF = Not oWin.CF_IsVistaLuxe
                End If
                If bCF Then
                    If oWin.CFNotSet_IsVivante Then
                        oWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(oPriceModContainer, m_iPriceBookID))
                        oWin.CFNotSet_IsVivante = False
                    End If
                    bCF = Not oWin.CF_IsVivante
                End If
            End If
            ' bCF is True here only when some group passed all of its tests. Otherwise the window
            ' gets no Stationary Screen mod and no history entry in this method.
            If bCF Then
                ' The amount comes from the named custom value, using the same container and price
                ' book ID that the conditions received.
                sglPercent = CustomValue("ReturnExtraStatScreenDeduct", New CustomPricingValueParam(oPriceModContainer, m_iPriceBookID))
                ' Example: a CustomValue result of 5 becomes -5, and -5 is what both the container
                ' and the history receive.
                sglPercent = -sglPercent

                ' The history call takes the amount twice, as percent and as price. After this
                ' copy both are the same negated value.
                sglPrice = sglPercent

                '/*Update this item's price mod*/
                oPriceModContainer.SetPriceModValue("Stationary Screen", sglPercent)

                '/*Add to pricing history*/
                AddPricingHistory("Stationary Screen", sglPercent, iWin, -1, -1, -1, "=", 85173, sglPrice, False)

            End If 'end condition
        Next
    End Sub
#End Region
End Class
