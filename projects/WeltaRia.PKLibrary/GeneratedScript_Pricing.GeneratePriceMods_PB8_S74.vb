' Computes venting price modifiers for each unit from one price book, using conditions on that
' unit's window info. For each unit, seven alternative condition chains decide whether a base
' "Venting" value applies, looked up from the unit height. A second test copies "Venting" into
' "Oversized Venting". Two more tests multiply "Oversized Venting" by factors looked up from the
' unit's pricing lookup answer. Each custom condition is evaluated at most once per window info
' object and cached on it, and every value written to a unit's price-mod container is also logged
' through AddPricingHistory.
Imports WeltaRia.Data

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs one pass over the first iWindowCount units, in index order. Each unit needs a container
    ''' in m_lUnitPriceMods, a window in lWinInfos and an entry in lGaInfos at the same index.
    ''' Results go only into each unit's container and the pricing history; the method returns
    ''' nothing. Units are independent of one another, but within a unit the four steps run in a
    ''' fixed order: "Oversized Venting" is first set from "Venting" and then multiplied, so its
    ''' final value depends on that order.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB8_S74(ByVal iWindowCount As Integer,
                                          ByVal iMullCount As Integer,
                                          ByVal iWindowsetCount As Integer,
                                          ByVal oWrap As AVSAWrapping,
                                          ByVal wrapProps As WrapInfo_PB8,
                                          ByVal lWsInfos() As WindowSetInfo_PB8,
                                          ByVal lMullInfos() As MullInfo_PB8,
                                          ByVal lWinInfos() As WindowInfo_PB8,
                                          ByVal lGaInfos() As GrilleAppInfo_PB8,
                                          ByVal lGlassInfos()() As GlassInfo_PB8,
                                          ByVal lSlabInfos()() As SlabInfo_PB8,
                                          ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        Dim wsInfo As WindowSetInfo_PB8 = Nothing
        Dim oWindow As WindowInfo_PB8
        Dim oGrilleApp As GrilleAppInfo_PB8
        Dim iWindowIdx As Integer
        Dim iWindowsetIdx As Integer
        Dim bIsUnitApplied As Boolean
        Dim pmContainer As NonCS_Pricing.PriceModContainer
        Dim sLUA As String
        Dim sDimA As String
        Dim sDimB As String
        ' dBasedModVal holds the value written to the container. dBaseVal holds the operand logged
        ' beside it: the looked-up value for "=" steps and the multiplier for "x" steps.
        Dim dBaseVal As Single
        Dim dBasedModVal As Single
        ' An iWindowCount of zero or less skips the loop, so nothing is written.
        For iWindowIdx = 0 To iWindowCount - 1
            ' The container at this index is read and updated by every step below, so a step can
            ' read a value that an earlier step stored for the same unit.
            pmContainer = m_lUnitPriceMods(iWindowIdx)
            oWindow = lWinInfos(iWindowIdx)
            oGrilleApp = lGaInfos(iWindowIdx)
            ' Stops at the first window set whose Windows contains this unit's window. If none
            ' contains it, wsInfo keeps whatever it held before.
            For iWindowsetIdx = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowsetIdx).windowSet.Windows.Contains(oWindow.oWindow) Then
                    wsInfo = lWsInfos(iWindowsetIdx)
                    Exit For
                End If
            Next
            '========================================================
            ' Adds venting for oversized units
            '========================================================
            bIsUnitApplied = (oWindow.QV35_Unit_ModelAnswer <> "XL Crank Out" AndAlso IsVisible(oWindow.Q35_Unit_Model))
            ' Start of the first of seven alternatives for base venting. Each alternative narrows
            ' bIsUnitApplied through a chain of ANDs. A later alternative runs only if every
            ' earlier one left the flag False. In effect the seven alternatives are OR'd together.
            bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(oWindow.Q20_Unit_Hinging))
            ' Cache pattern used throughout: the CustomCondition call runs only while the chain is
            ' still True and the CFNotSet flag is still set. Inside a single-line If, both
            ' statements after the colon belong to the inner Then. So the flag is cleared only
            ' when the result is actually stored, and a condition skipped here can still be
            ' computed in a later chain.
            If bIsUnitApplied Then If oWindow.CFNotSet_IsAwning Then oWindow.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsAwning = False
            ' Reads the cached result. If the condition was never evaluated because the chain was
            ' already False, this AND ignores the stale field, since bIsUnitApplied is False.
            bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsAwning)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
            bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
            bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsVinyl Then oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVinyl = False
            ' The vinyl and VistaLuxe tests are negated, so a unit passes them only when the
            ' condition is False.
            bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVinyl)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
            bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            ' Second alternative. It repeats the model and hinging guards but tests the casement
            ' condition instead of awning. Oversized, frame, vinyl and VistaLuxe results that were
            ' cached during the first alternative are reused here without calling CustomCondition
            ' again.
            If Not bIsUnitApplied Then
                bIsUnitApplied = (oWindow.QV35_Unit_ModelAnswer <> "XL Crank Out" AndAlso IsVisible(oWindow.Q35_Unit_Model))
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(oWindow.Q20_Unit_Hinging))
                If bIsUnitApplied Then If oWindow.CFNotSet_IsCasement Then oWindow.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsCasement = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsCasement)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVinyl Then oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVinyl = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVinyl)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            End If
            If Not bIsUnitApplied Then
                ' From this alternative on, the model answer and model visibility are no longer
                ' checked. Only the hinging answer and the visibility of the hinging question
                ' guard the chain.
                bIsUnitApplied = (oWindow.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(oWindow.Q20_Unit_Hinging))
                If bIsUnitApplied Then If oWindow.CFNotSet_IsCasementBay Then oWindow.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsCasementBay = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsCasementBay)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVinyl Then oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVinyl = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVinyl)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            End If
            If Not bIsUnitApplied Then
                ' Same chain as the casement bay alternative, with the casement bow condition as
                ' the distinguishing test.
                bIsUnitApplied = (oWindow.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(oWindow.Q20_Unit_Hinging))
                If bIsUnitApplied Then If oWindow.CFNotSet_IsCasementBow Then oWindow.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsCasementBow = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsCasementBow)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVinyl Then oWindow.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVinyl = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVinyl)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            End If
            If Not bIsUnitApplied Then
                ' The two inswing alternatives drop the vinyl test. They require the inswing unit
                ' to be priced as CS, which is the reverse of the later Oversized Venting tests.
                bIsUnitApplied = (oWindow.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(oWindow.Q20_Unit_Hinging))
                If bIsUnitApplied Then If oWindow.CFNotSet_IsInswgCSpricedAsCS Then oWindow.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsInswgCSpricedAsCS = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsInswgCSpricedAsCS)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsInswingCasement Then oWindow.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsInswingCasement = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsInswingCasement)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            End If
            If Not bIsUnitApplied Then
                ' Same as the previous alternative, except that the inswing French casement
                ' condition replaces the inswing casement one.
                bIsUnitApplied = (oWindow.QV20_Unit_HingingAnswer <> "S" AndAlso IsVisible(oWindow.Q20_Unit_Hinging))
                If bIsUnitApplied Then If oWindow.CFNotSet_IsInswgCSpricedAsCS Then oWindow.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsInswgCSpricedAsCS = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsInswgCSpricedAsCS)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsInswingFrenchCasement Then oWindow.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsInswingFrenchCasement = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsInswingFrenchCasement)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            End If
            If Not bIsUnitApplied Then
                ' The last alternative has no model or hinging guard. The French casement
                ' condition is evaluated unconditionally here when it is not yet cached.
                If oWindow.CFNotSet_IsFrenchCasement Then oWindow.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsFrenchCasement = False
                bIsUnitApplied = oWindow.CF_IsFrenchCasement
                ' The French unit qualifies only when it is not priced as CS; the inswing
                ' alternatives above require the opposite.
                If bIsUnitApplied Then If oWindow.CFNotSet_IsFrenchCSpricedAsCS Then oWindow.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsFrenchCSpricedAsCS = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsFrenchCSpricedAsCS)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            End If
            ' Reached with True if any of the seven alternatives passed. Every alternative also
            ' required oversized, sub-unit included frame and not VistaLuxe.
            If bIsUnitApplied Then
                ' The unit height is the key into the dimension table. Single holds it, so the
                ' looked-up value is kept at single precision.
                dBasedModVal = pmContainer.ContainingUnit.Height
                ' The dimension lookup takes a named table, a second key of "0" and the height. It
                ' returns the price for the band that contains the height.
                dBasedModVal = DataAccess.LookupPricingDim("CS-AW Oversized Hardware 2017", "0", dBasedModVal, Nothing, Nothing, m_iPriceBookID)
                dBaseVal = dBasedModVal
                ' Stored under "Venting" so the later Oversized Venting step can read it back from
                ' the same container.
                pmContainer.SetPriceModValue("Venting", dBasedModVal)
                ' Logged with operator "=" and the looked-up value as its operand. The final
                ' argument here is False, while the Oversized Venting entries below pass True.
                AddPricingHistory("Venting", dBasedModVal, iWindowIdx, -1, -1, -1, "=", 86892, dBaseVal, False)
            End If
            ' Start of the Oversized Venting test. First case: an inswing French casement that is
            ' not priced as CS, and that is also oversized, has the sub-unit included frame and is
            ' not VistaLuxe.
            If oWindow.CFNotSet_IsInswingFrenchCasement Then oWindow.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsInswingFrenchCasement = False
            bIsUnitApplied = oWindow.CF_IsInswingFrenchCasement
            If bIsUnitApplied Then If oWindow.CFNotSet_IsInswgCSpricedAsCS Then oWindow.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsInswgCSpricedAsCS = False
            bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsInswgCSpricedAsCS)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
            bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
            bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
            bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            ' Second case: a French casement that is oversized, not priced as CS, has the sub-unit
            ' included frame and is not VistaLuxe. This is checked only when the first case
            ' failed.
            If Not bIsUnitApplied Then
                If oWindow.CFNotSet_IsFrenchCasement Then oWindow.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsFrenchCasement = False
                bIsUnitApplied = oWindow.CF_IsFrenchCasement
                If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
                ' The oversized test comes before the priced-as-CS test here, which is the reverse
                ' of the order in the venting chain. Both results are cached, so the order only
                ' changes which CustomCondition calls run.
                If bIsUnitApplied Then If oWindow.CFNotSet_IsFrenchCSpricedAsCS Then oWindow.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsFrenchCSpricedAsCS = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsFrenchCSpricedAsCS)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            End If
            ' A unit passing this test gets Oversized Venting even if no venting alternative
            ' passed above.
            If bIsUnitApplied Then
                ' Reads whatever "Venting" the container holds for this unit. For a unit whose
                ' venting chain passed, this is the value just stored from the height lookup.
                dBaseVal = pmContainer.GetPriceModValue("Venting")
                dBasedModVal = dBaseVal
                ' Copies the venting value one to one. The two multiplier steps below scale this
                ' copy, so "Venting" itself is never changed by them.
                pmContainer.SetPriceModValue("Oversized Venting", dBasedModVal)
                ' Logged with "=" and the copied venting value as its operand, with True as the
                ' final argument.
                AddPricingHistory("Oversized Venting", dBasedModVal, iWindowIdx, -1, -1, -1, "=", 86894, dBaseVal, True)
            End If
            ' First multiplier test: the same inswing French, not-priced-as-CS chain as above. All
            ' of these results are already cached if that earlier chain evaluated them.
            If oWindow.CFNotSet_IsInswingFrenchCasement Then oWindow.CF_IsInswingFrenchCasement = CustomCondition("IsInswingFrenchCasement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsInswingFrenchCasement = False
            bIsUnitApplied = oWindow.CF_IsInswingFrenchCasement
            If bIsUnitApplied Then If oWindow.CFNotSet_IsInswgCSpricedAsCS Then oWindow.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsInswgCSpricedAsCS = False
            bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsInswgCSpricedAsCS)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
            bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
            bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
            bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            ' Otherwise an inswing casement that is not priced as CS, oversized, has the sub-unit
            ' included frame and is not VistaLuxe also qualifies for the inswing multiplier.
            If Not bIsUnitApplied Then
                If oWindow.CFNotSet_IsInswingCasement Then oWindow.CF_IsInswingCasement = CustomCondition("IsInswingCasement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsInswingCasement = False
                bIsUnitApplied = oWindow.CF_IsInswingCasement
                If bIsUnitApplied Then If oWindow.CFNotSet_IsInswgCSpricedAsCS Then oWindow.CF_IsInswgCSpricedAsCS = CustomCondition("IsInswgCSpricedAsCS", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsInswgCSpricedAsCS = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsInswgCSpricedAsCS)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
                bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
                If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
                bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            End If
            If bIsUnitApplied Then
                ' The unit's pricing lookup answer selects the row in the multiplier table. The
                ' second dimension is left empty.
                sLUA = oWindow.QV16_Unit_PricingLookupAnswer
                sDimB = String.Empty
                sDimA = "Inswing CS Oversized Multiplier 2017"
                ' The attribute lookup returns the multiplier for this unit. The "0" key matches
                ' the one used in the height lookup.
                dBasedModVal = DataAccess.LookupPricingAttr(sDimA, "0", sLUA, sDimB, m_iPriceBookID)
                dBaseVal = dBasedModVal
                ' Scales the Oversized Venting value set in the previous step. For example, with
                ' Oversized Venting at 40 and a multiplier of 1.25, the stored value becomes 50
                ' and the history records 1.25 as the operand.
                dBasedModVal = dBasedModVal * pmContainer.GetPriceModValue("Oversized Venting")
                pmContainer.SetPriceModValue("Oversized Venting", dBasedModVal)
                ' Logged with operator "x", so the history shows a multiplication by the factor in
                ' dBaseVal rather than a replacement value.
                AddPricingHistory("Oversized Venting", dBasedModVal, iWindowIdx, -1, -1, -1, "x", 86895, dBaseVal, True)
            End If
            ' Second multiplier test. It is evaluated independently of the inswing test above, so
            ' a unit passing both has Oversized Venting multiplied by both factors, inswing first.
            If oWindow.CFNotSet_IsFrenchCasement Then oWindow.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsFrenchCasement = False
            bIsUnitApplied = oWindow.CF_IsFrenchCasement
            If bIsUnitApplied Then If oWindow.CFNotSet_IsOversized Then oWindow.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsOversized = False
            bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsOversized)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsFrenchCSpricedAsCS Then oWindow.CF_IsFrenchCSpricedAsCS = CustomCondition("IsFrenchCSpricedAsCS", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsFrenchCSpricedAsCS = False
            bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsFrenchCSpricedAsCS)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsSubUnitIncludedFrame Then oWindow.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsSubUnitIncludedFrame = False
            bIsUnitApplied = (bIsUnitApplied AndAlso oWindow.CF_IsSubUnitIncludedFrame)
            If bIsUnitApplied Then If oWindow.CFNotSet_IsVistaLuxe Then oWindow.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(pmContainer, m_iPriceBookID)) : oWindow.CFNotSet_IsVistaLuxe = False
            bIsUnitApplied = (bIsUnitApplied AndAlso Not oWindow.CF_IsVistaLuxe)
            ' Applies only to oversized French casements that are not priced as CS, have the
            ' sub-unit included frame and are not VistaLuxe.
            If bIsUnitApplied Then
                sLUA = oWindow.QV16_Unit_PricingLookupAnswer
                sDimB = String.Empty
                sDimA = "French CS Oversized Multiplier 2017"
                ' Same lookup shape as the inswing multiplier, keyed by the pricing lookup answer,
                ' but read from the French multiplier table.
                dBasedModVal = DataAccess.LookupPricingAttr(sDimA, "0", sLUA, sDimB, m_iPriceBookID)
                dBaseVal = dBasedModVal
                ' Multiplies the current Oversized Venting, which may already include the inswing
                ' factor. For example, 40 × 1.25 = 50 followed by × 1.1 gives 55.
                dBasedModVal = dBasedModVal * pmContainer.GetPriceModValue("Oversized Venting")
                pmContainer.SetPriceModValue("Oversized Venting", dBasedModVal)
                ' Logged with "x" and this step's own multiplier as the operand. The history
                ' therefore holds one entry per factor applied.
                AddPricingHistory("Oversized Venting", dBasedModVal, iWindowIdx, -1, -1, -1, "x", 86896, dBaseVal, True)
            End If
        Next
    End Sub

End Class
