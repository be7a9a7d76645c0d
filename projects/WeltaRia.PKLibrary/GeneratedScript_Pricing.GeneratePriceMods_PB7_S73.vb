' Computes, for each window of a unit, the "Venting" and "Oversized Venting" price modifications
' and records every change it makes with AddPricingHistory. For each window, chains of
' short-circuited tests decide whether each step applies. The tests use question answers, question
' visibility and named custom conditions. A custom condition is evaluated at most once per
' WindowInfo_PB7: its CFNotSet_ flag and CF_ value keep the result, so later steps reuse it. The
' steps must run in order. Venting is looked up from the unit height, Oversized Venting copies
' Venting, and up to two multipliers then scale Oversized Venting in place, all inside the
' window's PriceModContainer from m_lUnitPriceMods.
Imports WeltaRia.Data
Imports WeltaRia.Interface

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "generated pricing code"

    ''' <summary>
    ''' Generates the venting price modifications for each window
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S73(ByVal iWindowCount As Int32, ByVal iMullCount As Int32, ByVal iWindowsetCount As Int32, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal [lWsInfos]() As WindowSetInfo_PB7, ByVal [lMullInfos]() As MullInfo_PB7, ByVal [lWinInfos]() As WindowInfo_PB7 _
        , ByVal [lGaInfos]() As GrilleAppInfo_PB7, ByVal [lGlassInfos]()() As GlassInfo_PB7, ByVal [lSlabInfos]()() As SlabInfo_PB7, ByVal [lWoodPanelInfos]()() As WoodPanelInfo_PB7)
        ' Value written to the price mod. In the Venting step it holds the table result, in the
        ' copy step the copied Venting value, and in the multiplier steps the product.
        Dim rFinalVal As Single
        ' Value passed to AddPricingHistory next to the final one. It equals rFinalVal in the
        ' Venting and copy steps, but in the multiplier steps it is the bare factor before
        ' multiplying.
        Dim rPreconvValue As Single
        ' Container of price mods for window w. Every CustomCondition call and every
        ' Get/SetPriceModValue in the loop body goes through it.
        Dim pc As PriceModContainer
        Dim fWinInfo As WindowInfo_PB7
        Dim fWindowSetInfo As WindowSetInfo_PB7 = Nothing
        Dim w As Integer
        Dim ws As Integer
        Dim fGaInfo As GrilleAppInfo_PB7
        Dim strAnswer As String
        Dim strUOM As String
        Dim strLookup As String
        Dim bCondition As Boolean
        ' Start of the window loop. Being zero, it makes every window from 0 to iWindowCount - 1
        ' get priced.
        Dim iLoopFrom As Int32 = 0

        ' lWinInfos, m_lUnitPriceMods and lGaInfos are indexed by the same w, so each needs at
        ' least iWindowCount entries. With a count of zero the body never runs and no price mod is
        ' touched.
        For w = iLoopFrom To iWindowCount - 1
            fWinInfo = lWinInfos(w)
            ' The container for window w comes from the class field m_lUnitPriceMods, so values
            ' set here stay on the class after this method returns.
            pc = m_lUnitPriceMods(w)
            fGaInfo = lGaInfos(w)
            ' Linear search for the first window set whose Windows collection holds this window's
            ' oWindow. Exit For keeps the first match if more than one set lists it.
            For ws = 0 To iWindowsetCount - 1
                If lWsInfos(ws).windowSet.Windows.Contains(fWinInfo.oWindow) Then
                    fWindowSetInfo = lWsInfos(ws)
                    Exit For
                End If
            Next

            'added condition check for EVO XL on 2-24-2014
            bCondition = fWinInfo.QV35_Unit_ModelAnswer <> "XL Crank Out" AndAlso IsVisible(fWinInfo.Q35_Unit_Model)
            ' The first alternative needs the model answer not to be "XL Crank Out" with its
            ' question visible, and the hinging answer not to be "S" with its question visible. A
            ' hidden question fails the guard whatever its answer is.
            bCondition = bCondition AndAlso fWinInfo.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(fWinInfo.Q20_Unit_Hinging)
            If bCondition Then
                ' This cache pattern repeats for every custom condition below. While the CFNotSet_
                ' flag is set, CustomCondition is called once with the container and price book,
                ' the result goes into CF_, and the flag is cleared. From then on only the cached
                ' value is read, in later steps of this pass and in later calls that get the same
                ' WindowInfo_PB7.
                If fWinInfo.CFNotSet_IsAwning Then
                    fWinInfo.CF_IsAwning = CustomCondition("IsAwning", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsAwning = False
                End If
                ' Each following If bCondition link runs only when every earlier link held. A
                ' false result ends the chain and leaves the remaining conditions unevaluated for
                ' now.
                bCondition = fWinInfo.CF_IsAwning
            End If
            ' The oversized and included-frame links recur in every chain of this method, so their
            ' first evaluation here usually serves all later steps for this window.
            If bCondition Then
                If fWinInfo.CFNotSet_IsOversized Then
                    fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsOversized = False
                End If
                bCondition = fWinInfo.CF_IsOversized
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsVinyl Then
                    fWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsVinyl = False
                End If
                ' Negated link: the chain goes on only for windows where IsVinyl is false.
                bCondition = Not fWinInfo.CF_IsVinyl
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsVistaLuxe Then
                    fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsVistaLuxe = False
                End If
                ' Negated link: the chain holds only when IsVistaLuxe is false.
                bCondition = Not fWinInfo.CF_IsVistaLuxe
            End If

            ' The second alternative is tried only when the awning chain failed. It repeats the
            ' same model and hinging guards, then needs IsCasement instead of IsAwning, followed
            ' by the same oversized, included-frame, not-vinyl and not-VistaLuxe links. The seven
            ' chains together form an OR of ANDs for the Venting step.
            If Not bCondition Then
                bCondition = fWinInfo.QV35_Unit_ModelAnswer <> "XL Crank Out" AndAlso IsVisible(fWinInfo.Q35_Unit_Model)
                bCondition = bCondition AndAlso fWinInfo.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(fWinInfo.Q20_Unit_Hinging)
                If bCondition Then
                    ' A window may pass the guards yet fail IsAwning, so IsCasement is first
                    ' evaluated here.
                    If fWinInfo.CFNotSet_IsCasement Then
                        fWinInfo.CF_IsCasement = CustomCondition("IsCasement", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsCasement = False
                    End If
                    bCondition = fWinInfo.CF_IsCasement
                End If
                If bCondition Then
                    ' If the awning chain got this far, the flag is already cleared and the stored
                    ' result is reused without another CustomCondition call.
                    If fWinInfo.CFNotSet_IsOversized Then
                        fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = fWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVinyl Then
                        fWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVistaLuxe Then
                        fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' The third alternative drops the model guard and keeps only the hinging guard. It
            ' then needs IsCasementBay, oversized, included frame, not vinyl and not VistaLuxe.
            If Not bCondition Then
                ' Re-evaluated on its own because the previous chain may have failed on a
                ' different link and left bCondition false.
                bCondition = fWinInfo.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(fWinInfo.Q20_Unit_Hinging)
                If bCondition Then
                    If fWinInfo.CFNotSet_IsCasementBay Then
                        fWinInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsCasementBay = False
                    End If
                    bCondition = fWinInfo.CF_IsCasementBay
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsOversized Then
                        fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = fWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVinyl Then
                        fWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVistaLuxe Then
                        fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' The fourth alternative matches the third, with IsCasementBow in place of
            ' IsCasementBay.
            If Not bCondition Then
                bCondition = fWinInfo.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(fWinInfo.Q20_Unit_Hinging)
                If bCondition Then
                    If fWinInfo.CFNotSet_IsCasementBow Then
                        fWinInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsCasementBow = False
                    End If
                    bCondition = fWinInfo.CF_IsCasementBow
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsOversized Then
                        fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = fWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVinyl Then
                        fWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVistaLuxe Then
                        fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' The fifth alternative keeps the hinging guard, then needs both IsInswgCSpricedAsCS
            ' and IsInswingCasement, then oversized, included frame and not VistaLuxe. Unlike the
            ' first four chains it has no vinyl link.
            If Not bCondition Then
                bCondition = fWinInfo.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(fWinInfo.Q20_Unit_Hinging)
                If bCondition Then
                    If fWinInfo.CFNotSet_IsInswgCSpricedAsCS Then
                        fWinInfo.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsInswgCSpricedAsCS = False
                    End If
                    ' A false IsInswgCSpricedAsCS ends this chain before IsInswingCasement is
                    ' evaluated. The multiplier steps further down may then evaluate it for the
                    ' first time.
                    bCondition = fWinInfo.CF_IsInswgCSpricedAsCS
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsInswingCasement Then
                        fWinInfo.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsInswingCasement = False
                    End If
                    bCondition = fWinInfo.CF_IsInswingCasement
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsOversized Then
                        fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = fWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVistaLuxe Then
                        fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' The sixth alternative mirrors the fifth, with IsInswingFrenchCasement in place of
            ' IsInswingCasement.
            If Not bCondition Then
                bCondition = fWinInfo.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(fWinInfo.Q20_Unit_Hinging)
                If bCondition Then
                    If fWinInfo.CFNotSet_IsInswgCSpricedAsCS Then
                        fWinInfo.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsInswgCSpricedAsCS = False
                    End If
                    bCondition = fWinInfo.CF_IsInswgCSpricedAsCS
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsInswingFrenchCasement Then
                        fWinInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsInswingFrenchCasement = False
                    End If
                    bCondition = fWinInfo.CF_IsInswingFrenchCasement
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsOversized Then
                        fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = fWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVistaLuxe Then
                        fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' The last alternative has no question guard at all. It needs IsFrenchCasement, not
            ' IsFrenchCSpricedAsCS, oversized, included frame and not VistaLuxe.
            If Not bCondition Then
                If fWinInfo.CFNotSet_IsFrenchCasement Then
                    fWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsFrenchCasement = False
                End If
                ' bCondition is false on entry here, so it is overwritten straight from the cached
                ' flag rather than combined with an earlier result.
                bCondition = fWinInfo.CF_IsFrenchCasement
                If bCondition Then
                    If fWinInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        fWinInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    ' Negated link: a French casement passes only when IsFrenchCSpricedAsCS is
                    ' false.
                    bCondition = Not fWinInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsOversized Then
                        fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = fWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVistaLuxe Then
                        fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' True here when any one of the seven chains held in full. Otherwise Venting is not
            ' written for this window in this pass.
            If bCondition Then
                'Venting
                rFinalVal = pc.ContainingUnit.Height
                ' Turns the containing unit's height, read through pc.ContainingUnit, into a price
                ' with the dimension table "CS-AW Oversized Hardware 2017" for the current price
                ' book. The looked-up value replaces the height in rFinalVal.
                rFinalVal = DataAccess.LookupPricingDim("CS-AW Oversized Hardware 2017", "0", rFinalVal, 0F, Nothing, m_iPriceBookID)
                rPreconvValue = rFinalVal
                ' Stored under "Venting" so the Oversized Venting copy step below can read it back
                ' from the same container.
                pc.SetPriceModValue("Venting", rFinalVal)

                ' Recorded as an assignment ("=") for window w, with the looked-up value on both
                ' value arguments.
                AddPricingHistory("Venting", rFinalVal, w, -1, -1, -1, "=", 85163, _
                    rPreconvValue, False)
            End If

            'oversized venting for inswing french casement and french CS on 2-26-2014
            If fWinInfo.CFNotSet_IsInswingFrenchCasement Then
                ' Reuses the value cached by the Venting step when that step reached
                ' IsInswingFrenchCasement. Otherwise it is evaluated here for the first time.
                fWinInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                fWinInfo.CFNotSet_IsInswingFrenchCasement = False
            End If
            ' The first copy chain needs IsInswingFrenchCasement, not IsInswgCSpricedAsCS,
            ' oversized, included frame and not VistaLuxe.
            bCondition = fWinInfo.CF_IsInswingFrenchCasement
            If bCondition Then
                If fWinInfo.CFNotSet_IsInswgCSpricedAsCS Then
                    fWinInfo.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsInswgCSpricedAsCS = False
                End If
                ' Negated here, whereas the sixth Venting chain needs IsInswgCSpricedAsCS to be
                ' true. This chain and that one therefore accept opposite values of the same
                ' cached condition.
                bCondition = Not fWinInfo.CF_IsInswgCSpricedAsCS
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsOversized Then
                    fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsOversized = False
                End If
                bCondition = fWinInfo.CF_IsOversized
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsVistaLuxe Then
                    fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsVistaLuxe = False
                End If
                bCondition = Not fWinInfo.CF_IsVistaLuxe
            End If

            ' The second copy chain: IsFrenchCasement, oversized, not IsFrenchCSpricedAsCS,
            ' included frame and not VistaLuxe. These are the seventh Venting chain's links in
            ' another order, so a window passing this chain also had Venting written above in this
            ' pass.
            If Not bCondition Then
                If fWinInfo.CFNotSet_IsFrenchCasement Then
                    fWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsFrenchCasement = False
                End If
                ' bCondition is false on entry, so the cached IsFrenchCasement value replaces it
                ' directly.
                bCondition = fWinInfo.CF_IsFrenchCasement
                If bCondition Then
                    If fWinInfo.CFNotSet_IsOversized Then
                        fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = fWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    ' Evaluated after the oversized check here, while the seventh Venting chain
                    ' evaluated it before. Either order gives the same combined result, since both
                    ' read the same cached flags.
                    If fWinInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                        fWinInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                    End If
                    bCondition = Not fWinInfo.CF_IsFrenchCSpricedAsCS
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVistaLuxe Then
                        fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' True when either copy chain held in full.
            If bCondition Then
                ' Copies the current Venting value unchanged, so this step has to follow the
                ' Venting step. GetPriceModValue returns whatever the container holds under that
                ' name.
                rFinalVal = pc.GetPriceModValue("Venting")
                rPreconvValue = rFinalVal
                ' Oversized Venting starts as a copy of Venting. The multiplier steps below scale
                ' this stored value in place.
                pc.SetPriceModValue("Oversized Venting", rFinalVal)

                ' Recorded as an assignment ("="), with the copied value on both value arguments.
                AddPricingHistory("Oversized Venting", rFinalVal, w, -1, -1, -1, "=", 85165, _
                    rPreconvValue, True)
            End If

            'oversized venting multiplier for inswing casement and inswing french casement
            If fWinInfo.CFNotSet_IsInswingFrenchCasement Then
                ' The inswing multiplier step begins with the same chain as the first copy chain.
                ' For an inswing French casement both steps agree, so Oversized Venting is set
                ' before it is scaled.
                fWinInfo.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                fWinInfo.CFNotSet_IsInswingFrenchCasement = False
            End If
            ' IsInswingFrenchCasement is read from the cache filled at the start of the copy step,
            ' so no new CustomCondition call happens here.
            bCondition = fWinInfo.CF_IsInswingFrenchCasement
            If bCondition Then
                If fWinInfo.CFNotSet_IsInswgCSpricedAsCS Then
                    fWinInfo.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsInswgCSpricedAsCS = False
                End If
                bCondition = Not fWinInfo.CF_IsInswgCSpricedAsCS
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsOversized Then
                    fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsOversized = False
                End If
                bCondition = fWinInfo.CF_IsOversized
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsVistaLuxe Then
                    fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsVistaLuxe = False
                End If
                bCondition = Not fWinInfo.CF_IsVistaLuxe
            End If

            ' Fallback chain: IsInswingCasement, not IsInswgCSpricedAsCS, oversized, included
            ' frame and not VistaLuxe.
            If Not bCondition Then
                If fWinInfo.CFNotSet_IsInswingCasement Then
                    fWinInfo.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsInswingCasement = False
                End If
                bCondition = fWinInfo.CF_IsInswingCasement
                If bCondition Then
                    If fWinInfo.CFNotSet_IsInswgCSpricedAsCS Then
                        fWinInfo.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsInswgCSpricedAsCS = False
                    End If
                    ' The same negation as the French chain above. A window with
                    ' IsInswgCSpricedAsCS true is never scaled by this step.
                    bCondition = Not fWinInfo.CF_IsInswgCSpricedAsCS
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsOversized Then
                        fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsOversized = False
                    End If
                    bCondition = fWinInfo.CF_IsOversized
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
                End If
                If bCondition Then
                    If fWinInfo.CFNotSet_IsVistaLuxe Then
                        fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                        fWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCondition = Not fWinInfo.CF_IsVistaLuxe
                End If
            End If

            ' True when either inswing chain held. The multiplier then applies on top of the value
            ' in the container.
            If bCondition Then
                ' The window's pricing lookup answer selects the attribute value in the multiplier
                ' table.
                strAnswer = fWinInfo.QV16_Unit_PricingLookupAnswer
                ' The unit of measure is passed empty to the attribute lookup.
                strUOM = String.Empty
                strLookup = "Inswing CS Oversized Multiplier 2017"

                ' Fetches the factor from "Inswing CS Oversized Multiplier 2017" for the current
                ' price book. rPreconvValue keeps this bare factor for the history.
                rFinalVal = DataAccess.LookupPricingAttr(strLookup, "0", strAnswer, strUOM, m_iPriceBookID)
                rPreconvValue = rFinalVal
                ' Scales the stored Oversized Venting in place. For example, a stored 40 and a
                ' factor of 1.5 give 60, and the history gets 60 with 1.5 as the preconversion
                ' value. Running this twice on the same container would compound the factor.
                rFinalVal *= pc.GetPriceModValue("Oversized Venting")
                pc.SetPriceModValue("Oversized Venting", rFinalVal)

                ' Recorded as a multiplication ("x"), so the history shows the product and the
                ' factor separately.
                AddPricingHistory("Oversized Venting", rFinalVal, w, -1, -1, -1, "x", 85166, _
                    rPreconvValue, True)
            End If

            'oversized venting for french CS on 2-26-2014
            If fWinInfo.CFNotSet_IsFrenchCasement Then
                ' The French multiplier step re-reads the flag cached by the earlier steps. It is
                ' only computed here if no earlier chain reached it.
                fWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                fWinInfo.CFNotSet_IsFrenchCasement = False
            End If
            ' The links match the second copy chain: IsFrenchCasement, oversized, not
            ' IsFrenchCSpricedAsCS, included frame and not VistaLuxe. A window passing them had
            ' Oversized Venting set in this pass.
            bCondition = fWinInfo.CF_IsFrenchCasement
            If bCondition Then
                If fWinInfo.CFNotSet_IsOversized Then
                    fWinInfo.CF_IsOversized = CustomCondition("IsOversized", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsOversized = False
                End If
                bCondition = fWinInfo.CF_IsOversized
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsFrenchCSpricedAsCS Then
                    fWinInfo.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsFrenchCSpricedAsCS = False
                End If
                ' Negated link: French casements for which IsFrenchCSpricedAsCS holds are not
                ' scaled here.
                bCondition = Not fWinInfo.CF_IsFrenchCSpricedAsCS
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                    fWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                End If
                bCondition = fWinInfo.CF_IsSubUnitIncludedFrame
            End If
            If bCondition Then
                If fWinInfo.CFNotSet_IsVistaLuxe Then
                    fWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New NonCS_Pricing.CustomPricingConditionParam(pc, m_iPriceBookID))
                    fWinInfo.CFNotSet_IsVistaLuxe = False
                End If
                bCondition = Not fWinInfo.CF_IsVistaLuxe
            End If

            ' If a window passes both the inswing and the French multiplier chains, both factors
            ' compound on the same Oversized Venting value, in that order.
            If bCondition Then
                strAnswer = fWinInfo.QV16_Unit_PricingLookupAnswer
                strUOM = String.Empty
                strLookup = "French CS Oversized Multiplier 2017"

                ' The factor comes from "French CS Oversized Multiplier 2017", looked up by the
                ' window's pricing answer and an empty unit of measure.
                rFinalVal = DataAccess.LookupPricingAttr(strLookup, "0", strAnswer, strUOM, m_iPriceBookID)
                rPreconvValue = rFinalVal
                ' Multiplies the value left by the copy step, or by the inswing multiplier if that
                ' step also applied.
                rFinalVal *= pc.GetPriceModValue("Oversized Venting")
                pc.SetPriceModValue("Oversized Venting", rFinalVal)

                ' Recorded as a multiplication ("x"), with the bare factor as the preconversion
                ' value.
                AddPricingHistory("Oversized Venting", rFinalVal, w, -1, -1, -1, "x", 85167, _
                    rPreconvValue, True)
            End If
        Next
    End Sub

#End Region

End Class
