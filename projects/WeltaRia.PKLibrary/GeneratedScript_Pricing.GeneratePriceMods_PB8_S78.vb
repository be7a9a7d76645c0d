' Decides for each window whether a stationary-screen deduction applies and, if so, writes the
' negated result of a custom value into that window's price-mod container and logs it to pricing
' history. Each window runs through a fixed chain of condition cases built from text answers,
' model visibility and named custom conditions. The first case that passes stops the rest, and
' every case leads to the same deduction. Custom conditions are evaluated lazily and cached on the
' window info through paired CFNotSet_ and CF_ fields, so later cases reuse earlier results.
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Price Buckets"
    ''' <summary>
    ''' The caller must pass an iWindowCount no larger than the lengths of lWinInfos and lGaInfos or
    ''' the count of m_lUnitPriceMods, and an iWindowsetCount no larger than lWsInfos, because each
    ''' is indexed from 0 to the count minus one without bounds checks. With iWindowCount of zero
    ''' the outer loop never runs and nothing is written. Of the remaining parameters, the shown
    ''' body reads only lWsInfos, lWinInfos and lGaInfos.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S78(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos As WindowSetInfo_PB8(), ByVal lMullInfos As MullInfo_PB8(), ByVal lWinInfos As WindowInfo_PB8(), ByVal lGaInfos As GrilleAppInfo_PB8(), ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())
        ' totalValue is not summed across windows. It is set equal to featureValue just before
        ' each history entry, so it only ever holds the current window's deduction.
        Dim totalValue, featureValue As Single
        Dim currWin As WindowInfo_PB8
        Dim currGa As GrilleAppInfo_PB8
        ' Initialised to Nothing once for the whole method and not reset per window, so when no
        ' set contains a window, currWs keeps whatever the previous window left in it.
        Dim currWs As WindowSetInfo_PB8 = Nothing
        Dim x, y As Integer
        Dim conditionTrue As Boolean
        Dim currMod As PriceModContainer

        ' Each pass handles one window end to end: it looks up the window set, runs the condition
        ' cascade, and writes the deduction only if some case passed. No state other than the
        ' cached CF_ flags on the window info and currWs carries from one window to the next.
        For x = 0 To iWindowCount - 1
            ' Position x ties three collections together: the price-mod container, the window info
            ' and the grille-app info are all assumed to describe the same window at the same
            ' index.
            currMod = m_lUnitPriceMods.Item(x)
            currWin = lWinInfos(x)
            currGa = lGaInfos(x)
            For y = 0 To iWindowsetCount - 1
                ' Checks whether this set's Windows collection holds the window object. Exit For
                ' keeps the first set found, so if a window appeared in two sets, the lower index
                ' wins.
                If lWsInfos(y).windowSet.Windows.Contains(currWin.oWindow) Then
                    currWs = lWsInfos(y)
                    Exit For
                End If
            Next

            'Line Item Outcome
            'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Casement without Grille)

            'Condition:  Results.Outcome(Quick Ship Casement without Grille)
            'Condition List: Pricing bucket match(Window matching: IsCasement,IsSpecialGeoStat = false,IsStandardVinylSegHead = false) - Pass; AND Pocket Type(Vivante,Vista Luxe = false,Sub-Unit (unit size) matching(Custom applied model, Custom Expert)) - Pass; AND Text Answer(QV35_Unit_ModelAnswer = Push Out) - Fail; AND Visibility(Q35_Unit_Model) - Fail; 
            If (currWin.QV35_Unit_ModelAnswer = "Push Out" OrElse Not IsVisible(currWin.Q35_Unit_Model)) Then
                ' OrElse short-circuits, so IsVisible is not called when the answer is already
                ' "Push Out". Either way the first case is rejected, and control falls to the next
                ' case because conditionTrue is left False.
                conditionTrue = False
            Else
                conditionTrue = True
            End If
            ' Every case in the cascade follows this shape: a gate on answers, then a nested chain
            ' where each step can only be reached if the previous one passed. A step that fails
            ' leaves conditionTrue False, and that False is what lets the next case run.
            If conditionTrue Then

                'casement
                If currWin.CFNotSet_IsCasement Then
                    ' The CFNotSet_ flag means the cached CF_ value has not been computed for this
                    ' window yet. The first case that reaches this point calls CustomCondition
                    ' once and clears the flag, so any later case asking for IsCasement reads the
                    ' cached value instead of calling again.
                    currWin.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                    currWin.CFNotSet_IsCasement = False
                End If
                ' The cached boolean is copied into conditionTrue, so a window that is not a
                ' casement ends this case here with False and moves on to the Casement Bow case.
                conditionTrue = currWin.CF_IsCasement
                 If conditionTrue Then

                    'special geometry/stat
                    If currWin.CFNotSet_IsSpecialGeoStat Then
                        currWin.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsSpecialGeoStat = False
                    End If
                    ' Negated because the case needs the window not to be special geometry or
                    ' stat. A cached True here turns into a False for the cascade.
                    conditionTrue = Not currWin.CF_IsSpecialGeoStat
                     If conditionTrue Then

                        'standard vinyl seg head
                        If currWin.CFNotSet_IsStandardVinylSegHead Then
                            currWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsStandardVinylSegHead = False
                        End If
                        ' The Push Out casement case further down excludes it too.
                        conditionTrue = Not currWin.CF_IsStandardVinylSegHead
                         ' Reached only for casements that are neither special geometry nor
                         ' standard vinyl seg head. If any earlier step failed, the later flags in
                         ' this chain stay unset and are computed by whichever later case reaches
                         ' them first.
                         If conditionTrue Then

                            'subUnitIncludedFrame
                            If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                                currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsSubUnitIncludedFrame = False
                            End If
                            ' Unlike the steps around it, this one is not negated: the
                            ' sub-unit-included-frame condition must be True for this case to
                            ' pass.
                            conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                             If conditionTrue Then

                                'vistaLuxe
                                If currWin.CFNotSet_IsVistaLuxe Then
                                    currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVistaLuxe = False
                                End If
                                ' For this case to pass, both of the last two steps must report
                                ' False, first for Vista Luxe and then for Vivante.
                                conditionTrue = Not currWin.CF_IsVistaLuxe
                                 If conditionTrue Then

                                    'vivante
                                    If currWin.CFNotSet_IsVivante Then
                                        currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                        currWin.CFNotSet_IsVivante = False
                                    End If
                                    ' This is the final value for the first case. True here skips
                                    ' every remaining case and goes straight to the deduction at
                                    ' the end of the loop body, since all later blocks are guarded
                                    ' by conditionTrue = False.
                                    conditionTrue = Not currWin.CF_IsVivante
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Runs only when the first case did not pass. Because every case ends by writing
            ' conditionTrue, this chain of If (conditionTrue = False) blocks acts as an ordered
            ' first-match search.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Casement Bow)
                'Condition:  Results.Outcome(Quick Ship Casement Bow)
                'Condition List: Pricing bucket match(Window matching: IsCasementBow,IsSubUnitIncludedFrame,IsVistaLuxe = false) - Pass; AND Text Answer(QV35_Unit_ModelAnswer = Push Out) - Fail; AND Visibility(Q35_Unit_Model) - Fail; 
                If (currWin.QV35_Unit_ModelAnswer = "Push Out" OrElse Not IsVisible(currWin.Q35_Unit_Model)) Then
                    ' Same Push Out and visibility gate as the first case, so a window rejected
                    ' there for its answer is rejected here too without any custom condition being
                    ' evaluated.
                    conditionTrue = False
                Else
                    conditionTrue = True
                End If
                If conditionTrue Then
                    'casementBow
                    If currWin.CFNotSet_IsCasementBow Then
                        ' IsCasementBow has its own cache pair. It is evaluated only for windows
                        ' that got this far, so for a window that already passed the first case,
                        ' its flag stays unset.
                        currWin.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsCasementBow = False
                    End If
                    ' Only three checks make up this case: bow, sub-unit included frame, and not
                    ' Vista Luxe. Vivante is not checked, so a Vivante bow window can still pass
                    ' here.
                    conditionTrue = currWin.CF_IsCasementBow
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vistaLuxe
                            If currWin.CFNotSet_IsVistaLuxe Then
                                currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVistaLuxe = False
                            End If
                            ' If IsSubUnitIncludedFrame was computed in the first case, the cached
                            ' value is reused here; only IsVistaLuxe might still need a call.
                            conditionTrue = Not currWin.CF_IsVistaLuxe
                        End If
                    End If
                End If
            End If
            ' Awning case gated on the same Push Out and visibility test. Its outcome is the same
            ' deduction as the casement cases; only the set of checks differs.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Awning without Grille)
                'Condition:  Results.Outcome(Quick Ship Awning without Grille)
                'Condition List: Pricing bucket match(Window matching: IsAwning,IsOversizedAwnPricedAsPicture,IsSubUnitIncludedFrame,IsVinyl,IsVistaLuxe = false) - Pass; AND Pocket Type(Vivante = false) - Pass; AND Text Answer(QV35_Unit_ModelAnswer = Push Out) - Fail; AND Visibility(Q35_Unit_Model) - Fail; 
                If (currWin.QV35_Unit_ModelAnswer = "Push Out" OrElse Not IsVisible(currWin.Q35_Unit_Model)) Then
                    conditionTrue = False
                Else
                    conditionTrue = True
                End If
                If conditionTrue Then

                    'awning
                    If currWin.CFNotSet_IsAwning Then
                        ' A window already known to be a casement from the first case still gets
                        ' IsAwning evaluated here, because each flag is cached independently and
                        ' no case infers one kind from another.
                        currWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsAwning = False
                    End If
                    conditionTrue = currWin.CF_IsAwning
                     If conditionTrue Then

                        'oversizedAwnPricedAsPicture
                        If currWin.CFNotSet_IsOversizedAwnPricedAsPicture Then
                            currWin.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsOversizedAwnPricedAsPicture = False
                        End If
                        ' This awning chain excludes IsOversizedAwnPricedAsPicture, not
                        ' IsOversized. The two flags are cached separately, and later cases use
                        ' IsOversized instead.
                        conditionTrue = Not currWin.CF_IsOversizedAwnPricedAsPicture
                         If conditionTrue Then

                            'subUnitIncludedFrame
                            If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                                currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsSubUnitIncludedFrame = False
                            End If
                            conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                             If conditionTrue Then

                                'vinyl
                                If currWin.CFNotSet_IsVinyl Then
                                    currWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVinyl = False
                                End If
                                ' Negated, so this case only passes for awnings where IsVinyl is
                                ' False. Vinyl awnings that fail here can still pass the Hoppe
                                ' case further down, which requires IsVinyl to be True.
                                conditionTrue = Not currWin.CF_IsVinyl
                                 If conditionTrue Then

                                    'vistaLuxe
                                    If currWin.CFNotSet_IsVistaLuxe Then
                                        currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                        currWin.CFNotSet_IsVistaLuxe = False
                                    End If
                                    conditionTrue = Not currWin.CF_IsVistaLuxe
                                     If conditionTrue Then

                                        'vivante
                                        If currWin.CFNotSet_IsVivante Then
                                            currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                            currWin.CFNotSet_IsVivante = False
                                        End If
                                        ' Last step of the awning case. With five nested steps, a
                                        ' True here means the window passed all the checks, both
                                        ' the positive and the negated ones.
                                        conditionTrue = Not currWin.CF_IsVivante
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' The four nominal-size awning cases that follow have no Push Out or visibility gate.
            ' That makes them the first cases a visible Push Out awning can pass, ahead of the
            ' Push Out awning case at the end.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Awning 2-6 x 4-0)
                'Condition:  Results.Outcome(Quick Ship Awning 2-6 x 4-0)
                'Condition List: Text Answer(QV17_Unit_NominalSizeAnswer = 2-6x4-0) - Pass; AND Pricing bucket match(Window matching: IsAwning,IsSubUnitIncludedFrame,IsVinyl,IsVistaLuxe = false) - Pass; AND Pocket Type(Vivante = false) - Pass; 
                conditionTrue = currWin.QV17_Unit_NominalSizeAnswer = "2-6x4-0"
                ' The size answer must equal the string exactly. For example, "2-6 x 4-0" with
                ' spaces would not match, and the window would move on to the next size case.
                If conditionTrue Then

                    'awning
                    If currWin.CFNotSet_IsAwning Then
                        currWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsAwning = False
                    End If
                    ' For any window that got here through the earlier awning case, IsAwning is
                    ' already cached, so no new CustomCondition call is made.
                    conditionTrue = currWin.CF_IsAwning
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vinyl
                            If currWin.CFNotSet_IsVinyl Then
                                currWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVinyl = False
                            End If
                            ' The size cases keep the Not IsVinyl rule from the awning case, so a
                            ' vinyl awning of a listed size does not pass here either.
                            conditionTrue = Not currWin.CF_IsVinyl
                             If conditionTrue Then

                                'vistaLuxe
                                If currWin.CFNotSet_IsVistaLuxe Then
                                    currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVistaLuxe = False
                                End If
                                conditionTrue = Not currWin.CF_IsVistaLuxe
                                 If conditionTrue Then

                                    'vivante
                                    If currWin.CFNotSet_IsVivante Then
                                        currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                        currWin.CFNotSet_IsVivante = False
                                    End If
                                    conditionTrue = Not currWin.CF_IsVivante
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Same chain as the previous size case with a different nominal size. A window's size
            ' answer can match only one of these four strings, so at most one size case can get
            ' past its first test.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Awning 3-0 x 4-0)
                'Condition:  Results.Outcome(Quick Ship Awning 3-0 x 4-0)
                'Condition List: Text Answer(QV17_Unit_NominalSizeAnswer = 3-0x4-0) - Pass; AND Pricing bucket match(Window matching: IsAwning,IsSubUnitIncludedFrame,IsVinyl,IsVistaLuxe = false) - Pass; AND Pocket Type(Vivante = false) - Pass; 
                conditionTrue = currWin.QV17_Unit_NominalSizeAnswer = "3-0x4-0"
                ' The checks are the same as in the 2-6x4-0 case; only the size string differs,
                ' and it must match exactly.
                If conditionTrue Then

                    'awning
                    If currWin.CFNotSet_IsAwning Then
                        currWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsAwning = False
                    End If
                    conditionTrue = currWin.CF_IsAwning
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vinyl
                            If currWin.CFNotSet_IsVinyl Then
                                currWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVinyl = False
                            End If
                            conditionTrue = Not currWin.CF_IsVinyl
                             If conditionTrue Then

                                'vistaLuxe
                                If currWin.CFNotSet_IsVistaLuxe Then
                                    currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVistaLuxe = False
                                End If
                                conditionTrue = Not currWin.CF_IsVistaLuxe
                                 If conditionTrue Then

                                    'vivante
                                    If currWin.CFNotSet_IsVivante Then
                                        currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                        currWin.CFNotSet_IsVivante = False
                                    End If
                                    conditionTrue = Not currWin.CF_IsVivante
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' A third nominal size with the same awning chain. When its size test fails, it leaves
            ' conditionTrue False and costs no CustomCondition calls.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Awning 3-6 x 4-0)
                'Condition:  Results.Outcome(Quick Ship Awning 3-6 x 4-0)
                'Condition List: Text Answer(QV17_Unit_NominalSizeAnswer = 3-6x4-0) - Pass; AND Pricing bucket match(Window matching: IsAwning,IsSubUnitIncludedFrame,IsVinyl,IsVistaLuxe = false) - Pass; AND Pocket Type(Vivante = false) - Pass; 
                conditionTrue = currWin.QV17_Unit_NominalSizeAnswer = "3-6x4-0"
                ' Entered only when the size answer is exactly "3-6x4-0". Once inside, the awning,
                ' frame, vinyl, Vista Luxe and Vivante flags are read from the cache when an
                ' earlier case has set them.
                If conditionTrue Then

                    'awning
                    If currWin.CFNotSet_IsAwning Then
                        currWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsAwning = False
                    End If
                    conditionTrue = currWin.CF_IsAwning
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vinyl
                            If currWin.CFNotSet_IsVinyl Then
                                currWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVinyl = False
                            End If
                            conditionTrue = Not currWin.CF_IsVinyl
                             If conditionTrue Then

                                'vistaLuxe
                                If currWin.CFNotSet_IsVistaLuxe Then
                                    currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVistaLuxe = False
                                End If
                                conditionTrue = Not currWin.CF_IsVistaLuxe
                                 If conditionTrue Then

                                    'vivante
                                    If currWin.CFNotSet_IsVivante Then
                                        currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                        currWin.CFNotSet_IsVivante = False
                                    End If
                                    conditionTrue = Not currWin.CF_IsVivante
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' The last nominal-size case. A size outside these four strings skips all four and
            ' continues to the inswing casement case.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Awning 4-0 x 4-0)
                'Condition:  Results.Outcome(Quick Ship Awning 4-0 x 4-0)
                'Condition List: Text Answer(QV17_Unit_NominalSizeAnswer = 4-0x4-0) - Pass; AND Pricing bucket match(Window matching: IsAwning,IsSubUnitIncludedFrame,IsVinyl,IsVistaLuxe = false) - Pass; AND Pocket Type(Vivante = false) - Pass; 
                conditionTrue = currWin.QV17_Unit_NominalSizeAnswer = "4-0x4-0"
                ' Only an exact "4-0x4-0" answer gets into this chain.
                If conditionTrue Then

                    'awning
                    If currWin.CFNotSet_IsAwning Then
                        currWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsAwning = False
                    End If
                    conditionTrue = currWin.CF_IsAwning
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vinyl
                            If currWin.CFNotSet_IsVinyl Then
                                currWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVinyl = False
                            End If
                            conditionTrue = Not currWin.CF_IsVinyl
                             If conditionTrue Then

                                'vistaLuxe
                                If currWin.CFNotSet_IsVistaLuxe Then
                                    currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVistaLuxe = False
                                End If
                                conditionTrue = Not currWin.CF_IsVistaLuxe
                                 If conditionTrue Then

                                    'vivante
                                    If currWin.CFNotSet_IsVivante Then
                                        currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                        currWin.CFNotSet_IsVivante = False
                                    End If
                                    ' After this point the cascade turns to casement kinds that
                                    ' the earlier gates did not cover.
                                    conditionTrue = Not currWin.CF_IsVivante
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' The inswing and French casement cases have no answer or visibility gate at all, so
            ' Push Out windows and windows with a hidden model can pass them.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Inswing Casement without Grille)
                'Condition:  Results.Outcome(Quick Ship Inswing Casement without Grille)
                'Condition List: Pricing bucket match(Window matching: IsInswingCasement,IsOversized,IsSubUnitIncludedFrame,IsVistaLuxe = false) - Pass; 
                'inswingCasement
                If currWin.CFNotSet_IsInswingCasement Then
                    ' Here a custom condition is the first test of the case, so any window that
                    ' reaches this block triggers at most one IsInswingCasement call, on its first
                    ' visit.
                    currWin.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                    currWin.CFNotSet_IsInswingCasement = False
                End If
                conditionTrue = currWin.CF_IsInswingCasement
                 If conditionTrue Then

                    'oversized
                    If currWin.CFNotSet_IsOversized Then
                        ' IsOversized is a flag separate from IsOversizedAwnPricedAsPicture. It is
                        ' cached the first time any of the inswing, French or Hoppe cases reaches
                        ' it.
                        currWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsOversized = False
                    End If
                    conditionTrue = Not currWin.CF_IsOversized
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vistaLuxe
                            If currWin.CFNotSet_IsVistaLuxe Then
                                currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVistaLuxe = False
                            End If
                            ' This case does not check Vivante, while the French casement case
                            ' below does.
                            conditionTrue = Not currWin.CF_IsVistaLuxe
                        End If
                    End If
                End If
            End If
            ' Reached only if the inswing casement case failed. IsOversized,
            ' IsSubUnitIncludedFrame and IsVistaLuxe may already be cached from it, depending on
            ' how far its chain got.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship French Casement without Grille)
                'Condition:  Results.Outcome(Quick Ship French Casement without Grille)
                'Condition List: Pricing bucket match(Window matching: IsFrenchCasement,IsOversized,IsSubUnitIncludedFrame,IsVistaLuxe = false) - Pass; 
                'frenchCasement
                If currWin.CFNotSet_IsFrenchCasement Then
                    ' The French casement condition has its own cache pair and is never inferred
                    ' from the inswing or inswing-French flags.
                    currWin.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                    currWin.CFNotSet_IsFrenchCasement = False
                End If
                conditionTrue = currWin.CF_IsFrenchCasement
                 If conditionTrue Then

                    'oversized
                    If currWin.CFNotSet_IsOversized Then
                        currWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsOversized = False
                    End If
                    conditionTrue = Not currWin.CF_IsOversized
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vistaLuxe
                            If currWin.CFNotSet_IsVistaLuxe Then
                                currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVistaLuxe = False
                            End If
                            conditionTrue = Not currWin.CF_IsVistaLuxe
                             If conditionTrue Then

                                'vivante
                                If currWin.CFNotSet_IsVivante Then
                                    currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVivante = False
                                End If
                                ' This is the only one of the three inswing and French casement
                                ' cases that also requires Vivante to be False.
                                conditionTrue = Not currWin.CF_IsVivante
                            End If
                        End If
                    End If
                End If
            End If
            ' The inswing French case has the same chain as the inswing casement case, with its
            ' own lead condition and no Vivante step.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Inswing French Casement without Grille)
                'Condition:  Results.Outcome(Quick Ship Inswing French Casement without Grille)
                'Condition List: Pricing bucket match(Window matching: IsInswingFrenchCasement,IsOversized,IsSubUnitIncludedFrame,IsVistaLuxe = false) - Pass; 
                'inswingFrenchCasement
                If currWin.CFNotSet_IsInswingFrenchCasement Then
                    ' For this window, the three earlier casement-kind flags may already be
                    ' cached, but this flag is computed here for the first time.
                    currWin.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                    currWin.CFNotSet_IsInswingFrenchCasement = False
                End If
                conditionTrue = currWin.CF_IsInswingFrenchCasement
                 If conditionTrue Then

                    'oversized
                    If currWin.CFNotSet_IsOversized Then
                        currWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsOversized = False
                    End If
                    conditionTrue = Not currWin.CF_IsOversized
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vistaLuxe
                            If currWin.CFNotSet_IsVistaLuxe Then
                                currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVistaLuxe = False
                            End If
                            conditionTrue = Not currWin.CF_IsVistaLuxe
                        End If
                    End If
                End If
            End If
            ' The Push Out and visibility gate comes back for casement bays. A bay window already
            ' rejected by that gate in the earlier cases is rejected here before any custom
            ' condition runs.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Casement Bay)
                'Condition:  Results.Outcome(Quick Ship Casement Bay)
                'Condition List: Pricing bucket match(Window matching: IsCasementBay,IsSubUnitIncludedFrame,IsVistaLuxe = false) - Pass; AND Text Answer(QV35_Unit_ModelAnswer = Push Out) - Fail; AND Visibility(Q35_Unit_Model) - Fail; 
                If (currWin.QV35_Unit_ModelAnswer = "Push Out" OrElse Not IsVisible(currWin.Q35_Unit_Model)) Then
                    conditionTrue = False
                Else
                    conditionTrue = True
                End If
                If conditionTrue Then
                    'casementBay
                    If currWin.CFNotSet_IsCasementBay Then
                        ' For windows that got past the gate, this is the first test and the only
                        ' flag this case adds. Frame and Vista Luxe come from the cache when
                        ' earlier cases have set them.
                        currWin.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsCasementBay = False
                    End If
                    conditionTrue = currWin.CF_IsCasementBay
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vistaLuxe
                            If currWin.CFNotSet_IsVistaLuxe Then
                                currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVistaLuxe = False
                            End If
                            conditionTrue = Not currWin.CF_IsVistaLuxe
                        End If
                    End If
                End If
            End If
            ' The Q cases invert the gate: they need the model answer to be exactly "Replacement"
            ' and the model question to be visible. For example, "Push Out" fails at the <> test,
            ' and IsVisible is not called.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Q Awning without Grille)
                'Condition:  Results.Outcome(Quick Ship Q Awning without Grille)
                'Condition List: Pricing bucket match(Window matching: IsAwning,IsSubUnitIncludedFrame,IsVistaLuxe = false) - Pass; AND Pocket Type(Vivante = false) - Pass; AND Text Answer(QV35_Unit_ModelAnswer = Replacement) - Fail; AND Visibility(Q35_Unit_Model) - Fail; 
                If (currWin.QV35_Unit_ModelAnswer <> "Replacement" OrElse Not IsVisible(currWin.Q35_Unit_Model)) Then
                    ' When this is set False, the rest of the Q awning chain is skipped without
                    ' any CustomCondition calls, and the Q casement case gets its turn.
                    conditionTrue = False
                Else
                    conditionTrue = True
                End If
                If conditionTrue Then

                    'awning
                    If currWin.CFNotSet_IsAwning Then
                        currWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsAwning = False
                    End If
                    ' Reaching this point needs a "Replacement" answer. Cases 1 to 3 had already
                    ' accepted "Replacement" answers, so a replacement awning that reaches this
                    ' point failed an earlier step, such as IsOversizedAwnPricedAsPicture or
                    ' IsVinyl.
                    conditionTrue = currWin.CF_IsAwning
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vistaLuxe
                            If currWin.CFNotSet_IsVistaLuxe Then
                                currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVistaLuxe = False
                            End If
                            conditionTrue = Not currWin.CF_IsVistaLuxe
                             If conditionTrue Then

                                'vivante
                                If currWin.CFNotSet_IsVivante Then
                                    currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVivante = False
                                End If
                                conditionTrue = Not currWin.CF_IsVivante
                            End If
                        End If
                    End If
                End If
            End If
            ' This is the replacement-only counterpart of the first case. It drops the
            ' special-geometry and seg-head exclusions, so a replacement casement turned away for
            ' one of those reasons can pass here.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Q Casement without Grille)
                'Condition:  Results.Outcome(Quick Ship Q Casement without Grille)
                'Condition List: Pricing bucket match(Window matching: IsCasement,IsSubUnitIncludedFrame,IsVistaLuxe = false) - Pass; AND Pocket Type(Vivante = false) - Pass; AND Text Answer(QV35_Unit_ModelAnswer = Replacement) - Fail; AND Visibility(Q35_Unit_Model) - Fail; 
                If (currWin.QV35_Unit_ModelAnswer <> "Replacement" OrElse Not IsVisible(currWin.Q35_Unit_Model)) Then
                    ' Same Replacement and visibility gate as the Q awning case. For a given
                    ' answer, the two gates always agree.
                    conditionTrue = False
                Else
                    conditionTrue = True
                End If
                If conditionTrue Then

                    'casement
                    If currWin.CFNotSet_IsCasement Then
                        currWin.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsCasement = False
                    End If
                    ' IsCasement is usually cached by now, since any window that passed the gate
                    ' here also passed the gate of the first case, where IsCasement is evaluated.
                    conditionTrue = currWin.CF_IsCasement
                     If conditionTrue Then

                        'subUnitIncludedFrame
                        If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                            currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSubUnitIncludedFrame = False
                        End If
                        conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                         If conditionTrue Then

                            'vistaLuxe
                            If currWin.CFNotSet_IsVistaLuxe Then
                                currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsVistaLuxe = False
                            End If
                            conditionTrue = Not currWin.CF_IsVistaLuxe
                             If conditionTrue Then

                                'vivante
                                If currWin.CFNotSet_IsVivante Then
                                    currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVivante = False
                                End If
                                conditionTrue = Not currWin.CF_IsVivante
                            End If
                        End If
                    End If
                End If
            End If
            ' The Hoppe screen-size awning case goes back to the Push Out exclusion gate and adds
            ' IsOversized, which earlier awning cases did not check.
            If (conditionTrue = False) Then

                'Outcome: [Stationary Screen] -1.000 + Results.Outcome(Quick Ship Hoppe Screen Size Awning without Grille)
                'Condition:  Results.Outcome(Quick Ship Hoppe Screen Size Awning without Grille)
                'Condition List: Pricing bucket match(Window matching: IsAwning,IsOversized,IsSubUnitIncludedFrame = false) - Pass; AND Pocket Type(Vivante = false) - Pass; AND Text Answer(QV35_Unit_ModelAnswer = Push Out) - Fail; AND Visibility(Q35_Unit_Model) - Fail; 
                If (currWin.QV35_Unit_ModelAnswer = "Push Out" OrElse Not IsVisible(currWin.Q35_Unit_Model)) Then
                    conditionTrue = False
                Else
                    conditionTrue = True
                End If
                If conditionTrue Then

                    'awning
                    If currWin.CFNotSet_IsAwning Then
                        currWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsAwning = False
                    End If
                    conditionTrue = currWin.CF_IsAwning
                     If conditionTrue Then

                        'oversized
                        If currWin.CFNotSet_IsOversized Then
                            currWin.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsOversized = False
                        End If
                        ' Negated: an oversized awning ends this case here with False and moves on
                        ' to the Push Out cases.
                        conditionTrue = Not currWin.CF_IsOversized
                         If conditionTrue Then

                            'subUnitIncludedFrame
                            If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                                currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsSubUnitIncludedFrame = False
                            End If
                            conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                             If conditionTrue Then

                                'vinyl
                                If currWin.CFNotSet_IsVinyl Then
                                    currWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVinyl = False
                                End If
                                ' Not negated, unlike the vinyl step in the other awning cases.
                                ' This case only passes when IsVinyl is True, so it takes vinyl
                                ' awnings that those cases turned away.
                                conditionTrue = currWin.CF_IsVinyl
                                 If conditionTrue Then

                                    'vistaLuxe
                                    If currWin.CFNotSet_IsVistaLuxe Then
                                        currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                        currWin.CFNotSet_IsVistaLuxe = False
                                    End If
                                    conditionTrue = Not currWin.CF_IsVistaLuxe
                                     If conditionTrue Then

                                        'vivante
                                        If currWin.CFNotSet_IsVivante Then
                                            currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                            currWin.CFNotSet_IsVivante = False
                                        End If
                                        ' If this is True, no Push Out case runs; if it is False,
                                        ' the window can only still pass one of the two Push Out
                                        ' cases below.
                                        conditionTrue = Not currWin.CF_IsVivante
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' From here on the gate is inverted to require a visible "Push Out" answer. These two
            ' cases are the only ones that require Push Out; the others either exclude it or do
            ' not look at the answer.
            If (conditionTrue = False) Then

                'Push Out casement
                If (currWin.QV35_Unit_ModelAnswer <> "Push Out" OrElse Not IsVisible(currWin.Q35_Unit_Model)) Then
                    ' For example, an answer of "Replacement" makes the <> test True, so this case
                    ' is skipped with conditionTrue False and the Push Out awning case is tried.
                    conditionTrue = False
                Else
                    conditionTrue = True
                End If
                If conditionTrue Then

                    'casement
                    If currWin.CFNotSet_IsCasement Then
                        currWin.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsCasement = False
                    End If
                    ' IsCasement is read from the cache if the first case got past its gate.
                    ' Because that gate rejected Push Out, a window seen here may be evaluating
                    ' IsCasement for the first time.
                    conditionTrue = currWin.CF_IsCasement
                     If conditionTrue Then

                        'special geometry/stat
                        If currWin.CFNotSet_IsSpecialGeoStat Then
                            currWin.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsSpecialGeoStat = False
                        End If
                        ' The Push Out casement excludes IsSpecialGeoStat and, like the first
                        ' casement case, IsStandardVinylSegHead.
                        conditionTrue = Not currWin.CF_IsSpecialGeoStat
                        ' The seg-head check is nested under the special-geometry check, so
                        ' IsStandardVinylSegHead is only evaluated or read when the window is not
                        ' special geometry. Otherwise conditionTrue stays False for the If on the
                        ' next step.
                        If conditionTrue Then
                            If currWin.CFNotSet_IsStandardVinylSegHead Then
                                currWin.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsStandardVinylSegHead = False
                            End If
                            conditionTrue = Not currWin.CF_IsStandardVinylSegHead
                        End If
                         ' This If sits outside the special-geometry block, but it still sees
                         ' False whenever either exclusion hit, so the frame, Vista Luxe and
                         ' Vivante steps are skipped.
                         If conditionTrue Then

                            'subUnitIncludedFrame
                            If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                                currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsSubUnitIncludedFrame = False
                            End If
                            conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                             If conditionTrue Then

                                'vistaLuxe
                                If currWin.CFNotSet_IsVistaLuxe Then
                                    currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVistaLuxe = False
                                End If
                                conditionTrue = Not currWin.CF_IsVistaLuxe
                                 If conditionTrue Then

                                    'vivante
                                    If currWin.CFNotSet_IsVivante Then
                                        currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                        currWin.CFNotSet_IsVivante = False
                                    End If
                                    ' Final result for Push Out casements. A False here lets the
                                    ' Push Out awning case run, and that case starts by testing
                                    ' IsAwning.
                                    conditionTrue = Not currWin.CF_IsVivante
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Last case in the cascade. If it fails, conditionTrue stays False, and the window
            ' gets no Stationary Screen value from this method.
            If (conditionTrue = False) Then

                'Push Out awning
                If (currWin.QV35_Unit_ModelAnswer <> "Push Out" OrElse Not IsVisible(currWin.Q35_Unit_Model)) Then
                    ' Same Push Out and visibility gate as the previous case. A window rejected
                    ' there for its answer is rejected here too, so only a window that passed that
                    ' gate and then failed a later step reaches IsAwning.
                    conditionTrue = False
                Else
                    conditionTrue = True
                End If
                If conditionTrue Then

                    'awning
                    If currWin.CFNotSet_IsAwning Then
                        currWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                        currWin.CFNotSet_IsAwning = False
                    End If
                    conditionTrue = currWin.CF_IsAwning
                     If conditionTrue Then

                        'oversizedAwnPricedAsPicture
                        If currWin.CFNotSet_IsOversizedAwnPricedAsPicture Then
                            currWin.CF_IsOversizedAwnPricedAsPicture = CustomCondition("IsOversizedAwnPricedAsPicture", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                            currWin.CFNotSet_IsOversizedAwnPricedAsPicture = False
                        End If
                        ' Like the first awning case, this one excludes
                        ' IsOversizedAwnPricedAsPicture rather than IsOversized.
                        conditionTrue = Not currWin.CF_IsOversizedAwnPricedAsPicture
                         If conditionTrue Then

                            'subUnitIncludedFrame
                            If currWin.CFNotSet_IsSubUnitIncludedFrame Then
                                currWin.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                currWin.CFNotSet_IsSubUnitIncludedFrame = False
                            End If
                            conditionTrue = currWin.CF_IsSubUnitIncludedFrame
                             If conditionTrue Then

                                'vinyl
                                If currWin.CFNotSet_IsVinyl Then
                                    currWin.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                    currWin.CFNotSet_IsVinyl = False
                                End If
                                ' Negated here, so Push Out vinyl awnings do not pass this case,
                                ' even though the Hoppe case above accepts vinyl awnings that are
                                ' not Push Out.
                                conditionTrue = Not currWin.CF_IsVinyl
                                 If conditionTrue Then

                                    'vistaLuxe
                                    If currWin.CFNotSet_IsVistaLuxe Then
                                        currWin.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                        currWin.CFNotSet_IsVistaLuxe = False
                                    End If
                                    conditionTrue = Not currWin.CF_IsVistaLuxe
                                     If conditionTrue Then

                                        'vivante
                                        If currWin.CFNotSet_IsVivante Then
                                            currWin.CF_IsVivante = CustomCondition("IsVivante", New CustomPricingConditionParam(currMod, m_iPriceBookID))
                                            currWin.CFNotSet_IsVivante = False
                                        End If
                                        conditionTrue = Not currWin.CF_IsVivante
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' conditionTrue is True here only if one of the cases above finished with True. Every
            ' case shares this single block, so which case matched makes no difference to the
            ' value written.
            If conditionTrue Then
                ' The deduction amount comes from a custom value keyed by this name, evaluated
                ' with the same mod container and price book as the conditions. Unlike the
                ' conditions, it is not cached and is computed once for each matching window.
                featureValue = CustomValue("ReturnExtraStatScreenDeduct", New CustomPricingValueParam(currMod, m_iPriceBookID))
                ' The sign is flipped, so a returned 12.5 is written as -12.5, and a returned -3
                ' would be written as +3.
                featureValue *= -1
                totalValue = featureValue
                ' Writes the value under the "Stationary Screen" key on this window's container.
                ' The same key appears in the history entry below, and changing one without the
                ' other would make the two records disagree.
                currMod.SetPriceModValue("Stationary Screen", featureValue)
                ' Logs the value under window index x. The three -1 arguments and the False flag
                ' are passed the same way for every match, and 86902 is passed unchanged with the
                ' "=" operator, along with the value just written.
                AddPricingHistory("Stationary Screen", featureValue, x, -1, -1, -1, "=", 86902, totalValue, False)
            End If
        Next

    End Sub
#End Region

End Class
