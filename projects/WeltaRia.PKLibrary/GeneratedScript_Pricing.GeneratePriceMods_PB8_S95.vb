' Adds hardware surcharges to each unit's "Hardware" price modifier in the active price book. For
' every window index it evaluates two rules built from the door hardware and handle type answers
' (each answer counts only while its question is visible) and from named custom conditions that
' are computed on first use and cached on the window info. The first rule covers the two "No
' Handle - Guts Only" handle types and prices from a named lookup key against the unit pricing
' lookup answer. The second rule covers every other handle type and prices from code "1779" with
' the hardware color and door hardware answers. Each match adds the looked-up amount to the
' running modifier in m_lUnitPriceMods and records a pricing history entry.
Imports System
Imports System.Math
Imports ZALDETIA.Protocol
Imports ZALDETIA.Language
Imports WeltaRia
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Runs once per pricing pass over windows 0 to iWindowCount - 1. It reads m_lUnitPriceMods(i),
    ''' lWinInfos(i) and lGaInfos(i) by the same index, so all three must hold at least iWindowCount
    ''' entries, and lWsInfos must hold at least iWindowsetCount entries. With iWindowCount = 0
    ''' nothing is read or priced. Each window is handled on its own: a rule's outcome for one index
    ''' never influences another index, apart from oWindowset, which is declared outside the loop.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB8_S95(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        ' Declared outside the window loop. If no window set contains the current window, this
        ' keeps the set found for an earlier window (or Nothing on the first pass) rather than
        ' being reset.
        Dim oWindowset As GeneratedScript_Pricing.WindowSetInfo_PB8 = Nothing
        For i As Integer = 0 To iWindowCount - 1
            ' The container holds this unit's accumulated price modifiers. Both rules read and
            ' write its "Hardware" entry, and it is also handed to every CustomCondition call so
            ' that the conditions are judged against this unit.
            Dim oPM As PriceModContainer = m_lUnitPriceMods(i)
            Dim oWinInfo As GeneratedScript_Pricing.WindowInfo_PB8 = lWinInfos(i)
            Dim oGrilleApp As GeneratedScript_Pricing.GrilleAppInfo_PB8 = lGaInfos(i)
            ' This is a linear search that takes the first window set whose Windows collection
            ' contains this window. Exit For stops at that first match, so if a window appeared in
            ' two sets, the earlier index would win.
            For w As Integer = 0 To iWindowsetCount - 1
                If (lWsInfos(w).windowSet.Windows.Contains(oWinInfo.oWindow)) Then
                    oWindowset = lWsInfos(w)
                    Exit For
                End If
            Next
            Dim bFormulaResult As Boolean
            ' Alternative 1 of the first rule. The door hardware answer must be "Multi-Point Lock"
            ' with its question visible. AndAlso short-circuits, so IsVisible is not called when
            ' the answer text differs. The string comparison is exact, so any change in case or
            ' spacing of the stored answer makes this fail.
            bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
            ' The handle type clause is joined to the hardware clause. If the hardware test
            ' already failed, neither the handle answer nor its visibility is looked at.
            bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            ' Each custom condition follows the same pattern. While its CFNotSet_ flag is True,
            ' the value has not been computed yet, so CustomCondition is called once, the result
            ' is stored in CF_, and the flag is cleared. Later tests of the same condition for
            ' this window, in any alternative of either rule, read the stored value instead of
            ' calling again.
            If bFormulaResult Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    ' A fresh CustomPricingConditionParam is built for every call, carrying this
                    ' unit's modifier container and the current price book ID.
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' The outcome is taken directly here: the unit must be an exterior door. The
                ' following conditions are mostly negated, so they require the unit not to be
                ' French hinged, loose frame, loose sill or vinyl.
                bFormulaResult = oWinInfo.CF_IsExteriorDoor
            End If
            ' Every condition block is skipped once bFormulaResult is False. After one failure,
            ' the remaining conditions in this alternative are neither evaluated nor cached. The
            ' order therefore sets which conditions get computed, not the final result.
            If bFormulaResult Then
                If oWinInfo.CFNotSet_IsFrenchHinged Then
                    oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchHinged = False
                End If
                bFormulaResult = Not oWinInfo.CF_IsFrenchHinged
            End If
            If bFormulaResult Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bFormulaResult = Not oWinInfo.CF_IsLooseFrame
            End If
            If bFormulaResult Then
                If oWinInfo.CFNotSet_IsLooseSill Then
                    oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSill = False
                End If
                bFormulaResult = Not oWinInfo.CF_IsLooseSill
            End If
            If bFormulaResult Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bFormulaResult = Not oWinInfo.CF_IsVinyl
            End If
            ' Alternative 2 runs only if alternative 1 failed. It repeats the same checks with the
            ' "Multi-Point Lock w/ Dummy Set" hardware answer. Conditions already computed in
            ' alternative 1 are reused from the cache.
            If Not bFormulaResult Then
                bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsFrenchHinged
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseFrame
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseSill
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Alternative 3 has the same shape for "Multi-Point Lock w/ 2 Point Flush Bolt" with
            ' the "No Handle - Guts Only" handle.
            If Not bFormulaResult Then
                bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsFrenchHinged
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseFrame
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseSill
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Alternative 4 uses the same answers as alternative 1, but the unit may instead be a
            ' folding door or window. It has no exterior door or French hinged test, so a folding
            ' unit that failed alternative 1 only because it is not an exterior door can still
            ' match here.
            If Not bFormulaResult Then
                bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseFrame
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseSill
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Alternatives 5 to 7 repeat alternatives 1 to 3 for the "No Handle - Guts Only - No
            ' Prep - Stat. Appearance" handle answer, with the same custom condition tests.
            If Not bFormulaResult Then
                bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                ' Alternatives 1 to 3 compare the handle answer with the shorter "No Handle - Guts
                ' Only" text, and these compare it with the longer text. Because the comparison is
                ' equality, a given answer can satisfy only one of the two groups.
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsFrenchHinged
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseFrame
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseSill
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Alternative 6 uses the Dummy Set hardware with the No Prep handle answer.
            If Not bFormulaResult Then
                bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsFrenchHinged
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseFrame
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseSill
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Alternative 7 uses the 2 Point Flush Bolt hardware with the No Prep handle answer.
            If Not bFormulaResult Then
                bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsFrenchHinged
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseFrame
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseSill
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Alternative 8 is the folding door or window variant of alternative 4, with the No
            ' Prep handle answer.
            If Not bFormulaResult Then
                bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseFrame
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseSill
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Alternative 9 uses "Multi-Point Lock" with "No Handle - Guts Only" again, but its
            ' conditions differ: not loose frame, not loose sill, is a pivot door, not vinyl and
            ' not VistaLuxeAL. It is the only alternative that consults the pivot and VistaLuxeAL
            ' conditions.
            If Not bFormulaResult Then
                bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseFrame
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseSill
                End If
                ' The pivot door condition is required to be true, unlike the negated checks
                ' around it.
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsPivotDoor Then
                        oWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsPivotDoor = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsPivotDoor
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsVinyl
                End If
                ' This is the last check of the first rule. If it leaves bFormulaResult False, no
                ' alternative matched and the first surcharge is skipped.
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsVistaLuxeAL Then
                        oWinInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsVistaLuxeAL
                End If
            End If
            ' The first surcharge is applied at most once per window, whichever of the nine
            ' alternatives matched.
            If bFormulaResult Then
                ' The unit's pricing lookup answer is the row selector for the lookup. The filter
                ' value sF is left empty for this key.
                Dim sQ As String = oWinInfo.QV16_Unit_PricingLookupAnswer
                Dim sF As String = String.Empty
                Dim sKeyName As String = "Hardware - Swing Door 3-pt Multi-Pt Guts Only 2017"
                ' The amount comes from the named key, attribute "0", the unit pricing lookup
                ' answer and the current price book. It is held in Single precision like the rest
                ' of the modifier arithmetic.
                Dim dUnitPrice As Single = DataAccess.LookupPricingAttr(sKeyName, "0", sQ, sF, m_iPriceBookID)
                ' The raw looked-up amount is kept before accumulation, so the history entry can
                ' show both the step's own amount and the running total.
                Dim dTempActualPrice As Single = dUnitPrice
                ' The amount is added to whatever "Hardware" already holds for this unit,
                ' including amounts from earlier pricing steps. Example: an existing 25 plus a
                ' lookup of 40 stores 65.
                dUnitPrice = dUnitPrice + oPM.GetPriceModValue("Hardware")
                oPM.SetPriceModValue("Hardware", dUnitPrice)
                ' The history entry receives the accumulated total (65 in that example) as the
                ' price and the raw 40 as the actual price. It is logged with "+", rule identifier
                ' 87338 and window index i. The three -1 arguments fill the remaining index
                ' positions.
                AddPricingHistory("Hardware", dUnitPrice, i, -1, -1, -1, "+", 87338, dTempActualPrice, False)
            End If
            ' The second rule starts from scratch, regardless of the first rule's outcome. Its
            ' handle tests require the answer to differ from both guts-only texts, while the first
            ' rule requires one of them. For any one window, at most one of the two surcharges is
            ' therefore added.
            bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
            ' Each <> test is paired with its own visibility check. The handle question must
            ' therefore be visible, and IsVisible can run twice for one window.
            bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
            If bFormulaResult Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' A custom condition already computed by the first rule for this window is read
                ' from the cache here without another call.
                bFormulaResult = oWinInfo.CF_IsExteriorDoor
            End If
            If bFormulaResult Then
                If oWinInfo.CFNotSet_IsFrenchHinged Then
                    oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchHinged = False
                End If
                ' This test is not negated, unlike the first rule: only French hinged exterior
                ' doors qualify for the second surcharge.
                bFormulaResult = oWinInfo.CF_IsFrenchHinged
            End If
            If bFormulaResult Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bFormulaResult = Not oWinInfo.CF_IsLooseFrame
            End If
            If bFormulaResult Then
                If oWinInfo.CFNotSet_IsLooseSill Then
                    oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSill = False
                End If
                bFormulaResult = Not oWinInfo.CF_IsLooseSill
            End If
            If bFormulaResult Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bFormulaResult = Not oWinInfo.CF_IsVinyl
            End If
            ' Alternative 2 of the second rule uses the "Multi-Point Lock w/ Dummy Set" hardware
            ' with the same handle exclusions and the same French hinged requirement.
            If Not bFormulaResult Then
                bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsFrenchHinged
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseFrame
                    ' The loose sill and vinyl checks sit inside the loose frame block. They are
                    ' reached only when that block ran, and each is still guarded by
                    ' bFormulaResult, so the result matches a flat chain of the same checks.
                    If bFormulaResult Then
                        If oWinInfo.CFNotSet_IsLooseSill Then
                            oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsLooseSill = False
                        End If
                        bFormulaResult = Not oWinInfo.CF_IsLooseSill
                    End If
                    If bFormulaResult Then
                        If oWinInfo.CFNotSet_IsVinyl Then
                            oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsVinyl = False
                        End If
                        bFormulaResult = Not oWinInfo.CF_IsVinyl
                    End If
                End If
            End If
            ' Alternative 3 of the second rule uses the "Multi-Point Lock w/ 2 Point Flush Bolt"
            ' hardware. The two handle exclusions are listed in the opposite order, which does not
            ' change the result.
            If Not bFormulaResult Then
                bFormulaResult = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                bFormulaResult = bFormulaResult AndAlso oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance" AndAlso IsVisible(oWinInfo.Q113_HardwareAccessories_DoorHandleType)
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsExteriorDoor
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsFrenchHinged Then
                        oWinInfo.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchHinged = False
                    End If
                    bFormulaResult = oWinInfo.CF_IsFrenchHinged
                End If
                If bFormulaResult Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bFormulaResult = Not oWinInfo.CF_IsLooseFrame
                    If bFormulaResult Then
                        If oWinInfo.CFNotSet_IsLooseSill Then
                            oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsLooseSill = False
                        End If
                        bFormulaResult = Not oWinInfo.CF_IsLooseSill
                    End If
                    If bFormulaResult Then
                        If oWinInfo.CFNotSet_IsVinyl Then
                            oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPM, m_iPriceBookID))
                            oWinInfo.CFNotSet_IsVinyl = False
                        End If
                        bFormulaResult = Not oWinInfo.CF_IsVinyl
                    End If
                End If
            End If
            ' The second surcharge is applied when any of its three alternatives matched.
            If bFormulaResult Then
                ' Unlike the first rule, the row selector here is the hardware color answer, and
                ' the door hardware answer is used as the filter.
                Dim sQ As String = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer
                Dim sF As String = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer
                Dim sKeyName As String = String.Empty
                ' The call passes an empty key name with attribute "1779". The door hardware
                ' answer used as the filter is the one that made an alternative match, so the
                ' price follows which lock variant was chosen.
                Dim dUnitPrice As Single = DataAccess.LookupPricingAttr(sKeyName, "1779", sQ, sF, m_iPriceBookID)
                Dim dTempActualPrice As Single = dUnitPrice
                dUnitPrice = dUnitPrice + oPM.GetPriceModValue("Hardware")
                oPM.SetPriceModValue("Hardware", dUnitPrice)
                AddPricingHistory("Hardware", dUnitPrice, i, -1, -1, -1, "+", 87339, dTempActualPrice, False)
            End If
        Next
    End Sub
End Class
