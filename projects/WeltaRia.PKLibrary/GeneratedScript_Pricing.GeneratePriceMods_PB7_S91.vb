' Adds door hardware charges to each window's "Hardware" price modifier within the current price
' book. For each window it takes the price-mod container from m_lUnitPriceMods and the info record
' from lWinInfos at the same index, then runs two rules in fixed order. Each rule is a chain of
' alternative branches that test the door hardware answer, whether its question is visible, the
' handle type answer and several custom pricing conditions; the first branch that passes decides.
' The first rule adds a looked-up amount to the existing modifier, the second overwrites it, and
' each logs its change through AddPricingHistory. Custom conditions are evaluated lazily and
' cached on the window record through paired CFNotSet_ and CF_ fields.
Option Explicit On
Option Strict Off

Imports System
Imports ZALDETIA.Data
Imports ZALDETIA.DataServicesProxy
Imports WeltaRia.PricingConditions
Imports ZALDETIA.Services
Imports WeltaRia.WindowCalculations
Imports WeltaRia.ReportGeneration
Imports WeltaRia.AcousticWAMath

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Methods"

    ''' <summary>
    ''' m_lUnitPriceMods, lWinInfos and lGaInfos are indexed by window position and need at least
    ''' iWindowCount entries; lWsInfos needs at least iWindowsetCount. A count of zero skips the
    ''' matching loop, so with iWindowCount = 0 nothing is changed. The results are the updated
    ''' price-mod containers, the cached condition values stored on each WindowInfo_PB7 and the
    ''' pricing history entries.
    ''' </summary>
    <WeltaRia.JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S91(iWindowCount As Integer, iMullCount As Integer, iWindowsetCount As Integer, oWrap As AVSAWrapping, wrapProps As WrapInfo_PB7, _
                                      lWsInfos() As WindowSetInfo_PB7, lMullInfos() As MullInfo_PB7, lWinInfos() As WindowInfo_PB7, _
                                      lGaInfos() As GrilleAppInfo_PB7, _
                                      lGlassInfos()() As GlassInfo_PB7, lSlabInfos()() As SlabInfo_PB7, lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' The container for the current window. Every condition call and price write in one
        ' iteration targets it.
        Dim oPMC As PriceModContainer
        Dim oWinInfo As WindowInfo_PB7
        Dim oGAInfo As GrilleAppInfo_PB7
        ' Set once before the window loop and overwritten only when the set scan finds a match.
        Dim oWsInfo As WindowSetInfo_PB7 = Nothing
        Dim idx As Integer, ipart As Integer
        ' Filled from the lookup result before any addition, so the history receives the raw
        ' looked-up amount rather than the modifier's prior value.
        Dim oldPriceModValue As Single
        Dim newPriceModValue As Single
        Dim queryStrCategory As String
        Dim queryStrAnswer As String
        Dim partName As String = String.Empty
        ' Holds the verdict of the branch being tested. Each check runs only while it is still
        ' True, and a False result at the end of a branch lets the next alternative start from
        ' scratch.
        Dim canAdd As Boolean

        'Window Iterations...
        For idx = 0 To iWindowCount - 1
            ' The same idx addresses the same window in m_lUnitPriceMods and lWinInfos, so both
            ' collections must be kept in the same order.
            oPMC = m_lUnitPriceMods(idx)
            oWinInfo = lWinInfos(idx)

            'IF the Window is part of an offered window set then get the subunityqty 
            oGAInfo = lGaInfos(idx)
            ' Scans window sets in index order and stops at the first one whose Windows collection
            ' contains this window's oWindow. If a window appears in several sets, the lowest
            ' index wins.
            For ipart = 0 To iWindowsetCount - 1
                If lWsInfos(ipart).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(ipart)
                    Exit For
                End If
            Next

            ' First alternative of the add rule. The door hardware answer counts only when
            ' IsVisible reports its question as visible, so an answer left on a hidden question
            ' cannot qualify. AndAlso skips the visibility call when the text does not match.
            canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
            ' The two no-handle answers each block the add. The comparisons are exact string
            ' matches, so a reworded answer text would silently stop matching.
            If canAdd Then canAdd = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
            If canAdd Then canAdd = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
            If canAdd Then
                ' A CFNotSet_ flag marks a condition as not yet computed for this window. The
                ' first branch that reaches it calls CustomCondition with this window's container
                ' and the price book, stores the result in the CF_ field and clears the flag. Each
                ' condition is therefore evaluated at most once per window across all twelve
                ' branches, and the stored value is reused on later calls unless other code sets
                ' the flag again.
                If oWinInfo.CFNotSet_IsBaldwin Then
                    oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsBaldwin = False
                End If
                ' Negated: a true result here excludes the window from this branch.
                canAdd = Not oWinInfo.CF_IsBaldwin
            End If
            If canAdd Then
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                ' Unlike the exclusions around it, this condition must be true for the branch to
                ' pass.
                canAdd = oWinInfo.CF_IsExteriorDoor
            End If
            If canAdd Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                ' Because canAdd short-circuits the chain, this condition is computed only for
                ' windows that passed every earlier check, and it may stay uncomputed if none
                ' does.
                canAdd = Not oWinInfo.CF_IsLooseFrame
            End If
            If canAdd Then
                If oWinInfo.CFNotSet_IsLooseSill Then
                    oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSill = False
                End If
                canAdd = Not oWinInfo.CF_IsLooseSill
            End If
            If canAdd Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                canAdd = Not oWinInfo.CF_IsVinyl
            End If

            ' Second alternative, reached only if the first failed, for the dummy-set hardware
            ' answer. The handle exclusions are listed in the opposite order, which does not
            ' change the result. Conditions already computed in the first branch come from the
            ' cache here.
            If canAdd = False Then
                canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If canAdd Then canAdd = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
                If canAdd Then canAdd = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
                If canAdd Then
                    If oWinInfo.CFNotSet_IsBaldwin Then
                        oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsBaldwin = False
                    End If
                    canAdd = Not oWinInfo.CF_IsBaldwin
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    canAdd = oWinInfo.CF_IsExteriorDoor
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseFrame
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseSill
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    canAdd = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Third alternative, for the two-point flush bolt hardware answer, with the same
            ' exterior-door requirement and exclusions as the first branch.
            If canAdd = False Then
                canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If canAdd Then canAdd = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
                If canAdd Then canAdd = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
                If canAdd Then
                    If oWinInfo.CFNotSet_IsBaldwin Then
                        oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsBaldwin = False
                    End If
                    canAdd = Not oWinInfo.CF_IsBaldwin
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    canAdd = oWinInfo.CF_IsExteriorDoor
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseFrame
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseSill
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    canAdd = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Fourth alternative. It uses the same hardware answer as the first branch but
            ' requires IsFoldingDoorOrWindow instead of IsExteriorDoor. A window that failed the
            ' first branch only on the exterior test can still qualify here. Example: for an
            ' answer of "Single Point Lock" with IsExteriorDoor false and IsFoldingDoorOrWindow
            ' true, branches one to three fail and this one passes.
            If canAdd = False Then
                canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If canAdd Then canAdd = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
                If canAdd Then canAdd = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
                If canAdd Then
                    If oWinInfo.CFNotSet_IsBaldwin Then
                        oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsBaldwin = False
                    End If
                    canAdd = Not oWinInfo.CF_IsBaldwin
                End If
                If canAdd Then
                    ' This condition is used only in the fourth branch of each rule, so for most
                    ' windows it is never evaluated.
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    canAdd = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseFrame
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseSill
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    canAdd = Not oWinInfo.CF_IsVinyl
                End If
            End If
            ' Fifth alternative, for the flush bolt and dummy set answer. The parenthesised "=
            ' False" tests are equivalent to the Not form used in the other branches.
            If canAdd = False Then
                canAdd = (oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware))
                If canAdd Then canAdd = (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
                If canAdd Then canAdd = (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance")
                If canAdd Then
                    If oWinInfo.CFNotSet_IsBaldwin Then
                        oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsBaldwin = False
                    End If
                    canAdd = (oWinInfo.CF_IsBaldwin = False)
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    canAdd = oWinInfo.CF_IsExteriorDoor
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    canAdd = (oWinInfo.CF_IsLooseFrame = False)
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    canAdd = (oWinInfo.CF_IsLooseSill = False)
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    canAdd = (oWinInfo.CF_IsVinyl = False)
                End If
            End If

            ' Sixth and last alternative, again for the plain single point lock answer. It has no
            ' exterior or folding test and instead requires IsPivotDoor, plus one extra exclusion
            ' checked at the end.
            If canAdd = False Then
                canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If canAdd Then canAdd = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only"
                If canAdd Then canAdd = oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance"
                If canAdd Then
                    If oWinInfo.CFNotSet_IsBaldwin Then
                        oWinInfo.CF_IsBaldwin = CustomCondition("IsBaldwin", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsBaldwin = False
                    End If
                    canAdd = Not oWinInfo.CF_IsBaldwin
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseFrame
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseSill
                End If
                If canAdd Then
                    ' Must be true, like the exterior and folding tests in the other branches.
                    If oWinInfo.CFNotSet_IsPivotDoor Then
                        oWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsPivotDoor = False
                    End If
                    canAdd = oWinInfo.CF_IsPivotDoor
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    canAdd = Not oWinInfo.CF_IsVinyl
                End If
                If canAdd Then
                    ' This exclusion appears only in the sixth branch of each rule.
                    If oWinInfo.CFNotSet_IsVistaLuxeAL Then
                        oWinInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    canAdd = (oWinInfo.CF_IsVistaLuxeAL = False)
                End If
            End If

            'IF HasDoorHardware is Yes Then
            If canAdd Then
                'IF Hardware Color is QV107 Then
                queryStrCategory = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer

                'IF Door Hardware 2.0 Hardware Add is QV112 Then
                queryStrAnswer = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer

                'Add QV Answer Hardware Add field 1738 to unit level price mod value for Hardware
                partName = String.Empty
                ' Looks up the amount keyed by an empty part name, the field code passed as a
                ' string, the hardware colour answer as category and the door hardware answer,
                ' within this price book. DirectCast requires the running object to be a
                ' VSAPKLibrary; otherwise it throws InvalidCastException.
                newPriceModValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(partName, "1738", queryStrCategory, queryStrAnswer, m_iPriceBookID)
                ' The history call receives the looked-up addend as its last argument and the
                ' summed modifier as its value.
                oldPriceModValue = newPriceModValue
                ' Adds to whatever the container already holds for "Hardware", so amounts set by
                ' earlier pricing steps are kept. Example: an existing modifier of 10 and a lookup
                ' of 25 give 35.
                newPriceModValue += oPMC.GetPriceModValue("Hardware")
                oPMC.SetPriceModValue("Hardware", newPriceModValue)

                'add the price mod to the history
                AddPricingHistory("Hardware", newPriceModValue, idx, , , , "+", 86055, oldPriceModValue)
                'END IF 'Door Hardware 2.0 Hardware Add is QV112
                'END 'IF Hardware Color is QV107
                'END 'IF HasDoorHardware is Yes
            End If

            ' The second rule starts fresh whatever the first rule decided, because canAdd is
            ' reassigned here, not combined. Its six branches mirror the first rule's but require
            ' the handle type to equal one specific answer instead of excluding the no-handle
            ' answers. They also drop the exclusion that opened each branch of the first rule.
            canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
            ' An exact match on one handle type answer. Any other handle text fails every branch
            ' of this rule.
            If canAdd Then canAdd = (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
            If canAdd Then
                ' Cached values from the first rule are reused here, so for a window that reached
                ' this condition earlier no new CustomCondition call is made.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                canAdd = oWinInfo.CF_IsExteriorDoor
            End If
            If canAdd Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                canAdd = Not oWinInfo.CF_IsLooseFrame
            End If
            If canAdd Then
                If oWinInfo.CFNotSet_IsLooseSill Then
                    oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSill = False
                End If
                canAdd = Not oWinInfo.CF_IsLooseSill
            End If
            If canAdd Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                canAdd = Not oWinInfo.CF_IsVinyl
            End If

            ' Second alternative of the overwrite rule, for the dummy-set hardware answer.
            If canAdd = False Then
                canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If canAdd Then canAdd = (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If canAdd Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    canAdd = oWinInfo.CF_IsExteriorDoor
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseFrame
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseSill
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    canAdd = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Third alternative, for the two-point flush bolt answer, with the same exterior-door
            ' requirement.
            If canAdd = False Then
                canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If canAdd Then canAdd = (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If canAdd Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    canAdd = oWinInfo.CF_IsExteriorDoor
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseFrame
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseSill
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    canAdd = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Fourth alternative. It requires IsFoldingDoorOrWindow in place of IsExteriorDoor for
            ' the plain single point lock answer.
            If canAdd = False Then
                canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If canAdd Then canAdd = (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If canAdd Then
                    If oWinInfo.CFNotSet_IsFoldingDoorOrWindow Then
                        oWinInfo.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    canAdd = oWinInfo.CF_IsFoldingDoorOrWindow
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseFrame
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseSill
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    canAdd = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Fifth alternative, for the flush bolt and dummy set answer.
            If canAdd = False Then
                canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock w/ 2 Pt Flush Bolt & Dummy Set" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If canAdd Then canAdd = (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If canAdd Then
                    If oWinInfo.CFNotSet_IsExteriorDoor Then
                        oWinInfo.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    canAdd = oWinInfo.CF_IsExteriorDoor
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseFrame
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseSill
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    canAdd = Not oWinInfo.CF_IsVinyl
                End If
            End If

            ' Sixth alternative. It requires IsPivotDoor and applies the same extra exclusion as
            ' the sixth branch of the first rule.
            If canAdd = False Then
                canAdd = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer = "Single Point Lock" AndAlso IsVisible(oWinInfo.Q112_HardwareAccessories_DoorHardware)
                If canAdd Then canAdd = (oWinInfo.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseFrame
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsLooseSill Then
                        oWinInfo.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSill = False
                    End If
                    canAdd = Not oWinInfo.CF_IsLooseSill
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsPivotDoor Then
                        oWinInfo.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsPivotDoor = False
                    End If
                    canAdd = oWinInfo.CF_IsPivotDoor
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    canAdd = Not oWinInfo.CF_IsVinyl
                End If
                If canAdd Then
                    If oWinInfo.CFNotSet_IsVistaLuxeAL Then
                        oWinInfo.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(oPMC, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVistaLuxeAL = False
                    End If
                    canAdd = (oWinInfo.CF_IsVistaLuxeAL = False)
                End If
            End If

            'IF HasDoorHardware is Yes Then
            If canAdd Then
                'IF Hardware Color is QV107 Then
                queryStrCategory = oWinInfo.QV107_HardwareAccessories_HardwareColorAnswer

                'IF Door Hardware 2.0 Hardware Add is QV112 Then
                queryStrAnswer = oWinInfo.QV112_HardwareAccessories_DoorHardwareAnswer

                'Set QV Answer Hardware Add field 1738 to unit level price mod value for Hardware
                partName = "Hardware - Swing Door Single-Pt Dallas Add 2017"
                ' Unlike the first lookup, this one passes a fixed part name and the field code
                ' "0", with the same category and answer inputs.
                newPriceModValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(partName, "0", queryStrCategory, queryStrAnswer, m_iPriceBookID)
                ' Nothing is added in this rule, so the value logged as old equals the new value.
                oldPriceModValue = newPriceModValue
                ' Overwrites the "Hardware" modifier instead of adding to it, so a window matching
                ' both rules ends with only this amount. Example: an existing 10 plus a first-rule
                ' lookup of 25 gives 35, then a lookup of 40 here leaves 40. The history shows a
                ' "+" entry followed by an "=" entry.
                oPMC.SetPriceModValue("Hardware", newPriceModValue)

                'add the price mod to the history
                AddPricingHistory("Hardware", newPriceModValue, idx, , , , "=", 86056, oldPriceModValue)
                'END IF 'Door Hardware 2.0 Hardware Add is QV112
                'END 'IF Hardware Color is QV107
                'END 'IF HasDoorHardware is Yes
            End If


            'END 'Window Iterations
        Next

    End Sub

#End Region

End Class
