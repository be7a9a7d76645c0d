' Computes the "Hardware" price modifier for each window by checking its door hardware and handle
' answers together with custom pricing conditions. For each window index it pairs the price mod
' container from m_lUnitPriceMods with the WindowInfo_PB7 at the same index, then runs two
' independent rule groups, each made of several alternatives that are OR'd together. When the
' first group matches, it adds a table amount to the existing "Hardware" value. When the second
' group matches, it overwrites that value with an amount from a fixed table, so the second group's
' result wins whenever both match. Custom conditions are computed lazily and cached on the
' WindowInfo_PB7 object through paired CF_/CFNotSet_ fields.
Option Strict Off
Imports System.Math
Imports WeltaRia.VSADataAccess
Imports ZALDETIA.Language

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Callers must supply lWinInfos, lGaInfos and m_lUnitPriceMods with at least iWindowCount
    ''' entries, and lWsInfos with at least iWindowsetCount entries, because each is indexed
    ''' directly inside the loops without bounds checks. Each window's results go to its own
    ''' container and history entries, tagged with the window's loop index.
    ''' </summary>
    <JitInPKCachingAttribute()> _
Private Sub GeneratePriceMods_PB7_S93(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
    ByVal lWsInfos() As GeneratedScript_Pricing.WindowSetInfo_PB7, ByVal lMullInfos() As GeneratedScript_Pricing.MullInfo_PB7, ByVal lWinInfos() As GeneratedScript_Pricing.WindowInfo_PB7, ByVal lGaInfos() As GeneratedScript_Pricing.GrilleAppInfo_PB7, _
    ByVal lGlassInfos()() As GeneratedScript_Pricing.GlassInfo_PB7, ByVal lSlabInfos()() As GeneratedScript_Pricing.SlabInfo_PB7, ByVal lWoodPanelInfos()() As GeneratedScript_Pricing.WoodPanelInfo_PB7)

        ' Holds the raw table amount for one lookup, kept apart from dResult so that the history
        ' entry can record both the increment and the resulting total.
        Dim priceMod As Single

        Dim ui_HW_COLOR As String
        Dim ui_HARDWARE As String

        ' Declared once outside the window loop and never reset per window, so a window that no
        ' window set contains keeps the set found for the previous window, or Nothing for the
        ' first window.
        Dim wsi As WindowSetInfo_PB7 = Nothing

        Dim i, k As Integer


        ' First receives the looked-up amount; in the additive branch it is then turned into the
        ' running total that gets stored back into the container.
        Dim dResult As Single

        Dim pmCon As PriceModContainer
        Dim gai As GrilleAppInfo_PB7
        Dim strTableName As String
        ' Reused by every rule alternative: each alternative only recomputes it when all earlier
        ' alternatives in the same group left it False.
        Dim bUseCondition As Boolean
        Dim wi As WindowInfo_PB7


        ' The loop index i is passed to AddPricingHistory as the window index, so history rows
        ' line up with the positions in lWinInfos and m_lUnitPriceMods.
        For i = 0 To iWindowCount - 1
            ' Container and window info share index i; a shorter m_lUnitPriceMods would throw here
            ' before any rule is evaluated.
            pmCon = m_lUnitPriceMods(i)
            wi = lWinInfos(i)
            ' Get the associated grille application info object
            gai = lGaInfos(i)

            '-- Look through the windowsets to find the one that has the current window in it
            '-- and set the wsi (window set info) variable to that info
            For k = 0 To iWindowsetCount - 1
                ' The first window set whose Windows collection contains this window wins, because
                ' Exit For stops the search at that match.
                If lWsInfos(k).windowSet.Windows.Contains(wi.oWindow) Then
                    wsi = lWsInfos(k)
                    Exit For
                End If
            Next

            ' First group, alternative A: the door hardware answer must be exactly "Multi-Point
            ' Lock" and its question visible. AndAlso short-circuits, so IsVisible runs only when
            ' the answer matches. The two following lines exclude both "No Handle - Guts Only"
            ' handle variants.
            bUseCondition = (wi.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(wi.Q112_HardwareAccessories_DoorHardware))
            bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance")
            bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
            ' Lazy cache pattern used throughout: while CFNotSet_X is True the condition has not
            ' been computed, so CustomCondition is called once with this window's container and
            ' price book, and then the flag is cleared. Any later check of the same condition for
            ' this window object, in this method or elsewhere, reads the cached CF_ value instead
            ' of calling CustomCondition again.
            If bUseCondition Then
                If wi.CFNotSet_IsExteriorDoor Then
                    wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                    wi.CFNotSet_IsExteriorDoor = False
                End If
                ' Example: if IsExteriorDoor comes back False, bUseCondition becomes False, and
                ' the French-hinged, loose-frame, loose-sill and vinyl checks below are skipped
                ' entirely, so their conditions stay uncomputed. Control then falls through to
                ' alternative B.
                bUseCondition = wi.CF_IsExteriorDoor
            End If
            ' This and the next three checks are negated: alternative A needs the window not to be
            ' French hinged, loose frame, loose sill or vinyl.
            If bUseCondition Then
                If wi.CFNotSet_IsFrenchHinged Then
                    wi.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                    wi.CFNotSet_IsFrenchHinged = False
                End If
                bUseCondition = Not wi.CF_IsFrenchHinged
            End If
            If bUseCondition Then
                If wi.CFNotSet_IsLooseFrame Then
                    wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                    wi.CFNotSet_IsLooseFrame = False
                End If
                bUseCondition = Not wi.CF_IsLooseFrame
            End If
            If bUseCondition Then
                If wi.CFNotSet_IsLooseSill Then
                    wi.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                    wi.CFNotSet_IsLooseSill = False
                End If
                bUseCondition = Not wi.CF_IsLooseSill
            End If
            If bUseCondition Then
                If wi.CFNotSet_IsVinyl Then
                    wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                    wi.CFNotSet_IsVinyl = False
                End If
                bUseCondition = Not wi.CF_IsVinyl
            End If
            ' Alternative B is tried only when A failed. It uses the same chain of custom
            ' conditions, but the hardware answer must be "Multi-Point Lock w/ Dummy Set".
            If Not bUseCondition Then
                bUseCondition = (wi.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(wi.Q112_HardwareAccessories_DoorHardware))
                ' The two handle exclusions appear in the reverse order from alternative A; with
                ' AndAlso the order does not change the outcome.
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance")
                If bUseCondition Then
                    ' Because A needs a different hardware answer, A never reached this point for
                    ' a window that matches B. The cached value is reused only if some other code
                    ' has already cleared the flag.
                    If wi.CFNotSet_IsExteriorDoor Then
                        wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsExteriorDoor = False
                    End If
                    bUseCondition = wi.CF_IsExteriorDoor
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsFrenchHinged Then
                        wi.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsFrenchHinged = False
                    End If
                    bUseCondition = Not wi.CF_IsFrenchHinged
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseFrame Then
                        wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseFrame = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseFrame
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseSill Then
                        wi.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseSill = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseSill
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsVinyl Then
                        wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsVinyl = False
                    End If
                    bUseCondition = Not wi.CF_IsVinyl
                End If
            End If
            ' Alternative C has the same structure as A and B, with the hardware answer
            ' "Multi-Point Lock w/ 2 Point Flush Bolt".
            If Not bUseCondition Then
                bUseCondition = (wi.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(wi.Q112_HardwareAccessories_DoorHardware))
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance")
                If bUseCondition Then
                    If wi.CFNotSet_IsExteriorDoor Then
                        wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsExteriorDoor = False
                    End If
                    bUseCondition = wi.CF_IsExteriorDoor
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsFrenchHinged Then
                        wi.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsFrenchHinged = False
                    End If
                    bUseCondition = Not wi.CF_IsFrenchHinged
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseFrame Then
                        wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseFrame = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseFrame
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseSill Then
                        wi.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseSill = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseSill
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsVinyl Then
                        wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsVinyl = False
                    End If
                    bUseCondition = Not wi.CF_IsVinyl
                End If
            End If
            ' Alternative D uses the plain "Multi-Point Lock" answer again, but it replaces the
            ' exterior-door and not-French-hinged checks with a positive IsFoldingDoorOrWindow
            ' check. A window that failed A only on IsExteriorDoor or IsFrenchHinged can still
            ' qualify here.
            If Not bUseCondition Then
                bUseCondition = (wi.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(wi.Q112_HardwareAccessories_DoorHardware))
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only - No Prep - Stat. Appearance")
                If bUseCondition Then
                    ' IsFoldingDoorOrWindow is new to this group. The loose-frame, loose-sill and
                    ' vinyl values below may already be cached from alternative A, which evaluates
                    ' the same window with the same hardware answer.
                    If wi.CFNotSet_IsFoldingDoorOrWindow Then
                        wi.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bUseCondition = wi.CF_IsFoldingDoorOrWindow
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseFrame Then
                        wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseFrame = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseFrame
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseSill Then
                        wi.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseSill = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseSill
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsVinyl Then
                        wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsVinyl = False
                    End If
                    bUseCondition = Not wi.CF_IsVinyl
                End If
            End If
            ' Alternative E excludes only "No Handle - Guts Only", so the "No Prep - Stat.
            ' Appearance" handle variant can pass here. It requires a pivot door that is not
            ' VistaLuxeAL, and it does not check IsVinyl.
            If Not bUseCondition Then
                bUseCondition = (wi.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(wi.Q112_HardwareAccessories_DoorHardware))
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer <> "No Handle - Guts Only")
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseFrame Then
                        wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseFrame = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseFrame
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseSill Then
                        wi.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseSill = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseSill
                End If
                ' IsPivotDoor is a positive requirement, unlike the negated loose-frame and
                ' loose-sill checks before it.
                If bUseCondition Then
                    If wi.CFNotSet_IsPivotDoor Then
                        wi.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsPivotDoor = False
                    End If
                    bUseCondition = wi.CF_IsPivotDoor
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsVistaLuxeAL Then
                        wi.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bUseCondition = Not wi.CF_IsVistaLuxeAL
                End If
            End If
            ' Reached with True if any one of alternatives A to E matched; the matching
            ' alternative is not recorded.
            If bUseCondition Then

                ' Set all 3 parameters for looking up the pricing attribute
                ' Set table to empty string to look across all tables
                ' Set the column parameter to the item resource name (not including the priceline id)
                ' Set the row parameter to the price selection made by the user

                ' Hardware
                ui_HW_COLOR = wi.QV107_HardwareAccessories_HardwareColorAnswer
                ' The door hardware answer doubles as the row key, alongside the hardware colour
                ' answer.
                ui_HARDWARE = wi.QV112_HardwareAccessories_DoorHardwareAnswer
                ' Reset on each use, because strTableName is shared with the second group, which
                ' sets a fixed table name.
                strTableName = String.Empty
                ' The result depends on the colour and hardware answers, the column key "1736",
                ' and the window's price book.
                dResult = DataAccess.LookupPricingAttr(strTableName, "1736", ui_HW_COLOR, ui_HARDWARE, m_iPriceBookID)

                ' Set the priceMod variable to the value from the table
                ' Also add this value to the price mod accumulator if needed
                priceMod = CSng(dResult)
                ' Accumulates onto whatever "Hardware" value the container already holds. Example:
                ' an existing value of 40 and a lookup of 25 give dResult 65, which is stored,
                ' while priceMod stays 25.
                dResult += pmCon.GetPriceModValue("Hardware")
                pmCon.SetPriceModValue("Hardware", dResult)
                ' Records the new total (dResult), the increment (priceMod) and the "+" operator
                ' for window i; the three -1 arguments fill the history's other index positions.
                AddPricingHistory("Hardware", dResult, i, -1, -1, -1, "+", 86058, priceMod, False)


            End If

            ' The second group starts fresh: bUseCondition is recomputed from the answers, so the
            ' first group's outcome does not carry over. Here the handle type must be exactly
            ' "Dallas", which also passes the first group's handle exclusions, so both groups can
            ' match the same window.
            bUseCondition = (wi.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(wi.Q112_HardwareAccessories_DoorHardware))
            bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
            ' The custom condition values computed by the first group for this window are normally
            ' reused here, because their CFNotSet_ flags were already cleared.
            If bUseCondition Then
                If wi.CFNotSet_IsExteriorDoor Then
                    wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                    wi.CFNotSet_IsExteriorDoor = False
                End If
                bUseCondition = wi.CF_IsExteriorDoor
            End If
            If bUseCondition Then
                If wi.CFNotSet_IsFrenchHinged Then
                    wi.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                    wi.CFNotSet_IsFrenchHinged = False
                End If
                bUseCondition = Not wi.CF_IsFrenchHinged
            End If
            If bUseCondition Then
                If wi.CFNotSet_IsLooseFrame Then
                    wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                    wi.CFNotSet_IsLooseFrame = False
                End If
                bUseCondition = Not wi.CF_IsLooseFrame
            End If
            If bUseCondition Then
                If wi.CFNotSet_IsLooseSill Then
                    wi.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                    wi.CFNotSet_IsLooseSill = False
                End If
                bUseCondition = Not wi.CF_IsLooseSill
            End If
            If bUseCondition Then
                If wi.CFNotSet_IsVinyl Then
                    wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                    wi.CFNotSet_IsVinyl = False
                End If
                bUseCondition = Not wi.CF_IsVinyl
            End If
            ' Alternative B of the second group: "Multi-Point Lock w/ Dummy Set" with a Dallas
            ' handle, followed by the same exterior-door chain as alternative A.
            If Not bUseCondition Then
                bUseCondition = (wi.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ Dummy Set" AndAlso IsVisible(wi.Q112_HardwareAccessories_DoorHardware))
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If bUseCondition Then
                    If wi.CFNotSet_IsExteriorDoor Then
                        wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsExteriorDoor = False
                    End If
                    bUseCondition = wi.CF_IsExteriorDoor
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsFrenchHinged Then
                        wi.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsFrenchHinged = False
                    End If
                    bUseCondition = Not wi.CF_IsFrenchHinged
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseFrame Then
                        wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseFrame = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseFrame
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseSill Then
                        wi.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseSill = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseSill
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsVinyl Then
                        wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsVinyl = False
                    End If
                    bUseCondition = Not wi.CF_IsVinyl
                End If
            End If
            ' Alternative C of the second group: "Multi-Point Lock w/ 2 Point Flush Bolt" with a
            ' Dallas handle.
            If Not bUseCondition Then
                bUseCondition = (wi.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock w/ 2 Point Flush Bolt" AndAlso IsVisible(wi.Q112_HardwareAccessories_DoorHardware))
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If bUseCondition Then
                    If wi.CFNotSet_IsExteriorDoor Then
                        wi.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsExteriorDoor = False
                    End If
                    bUseCondition = wi.CF_IsExteriorDoor
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsFrenchHinged Then
                        wi.CF_IsFrenchHinged = CustomCondition("IsFrenchHinged", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsFrenchHinged = False
                    End If
                    bUseCondition = Not wi.CF_IsFrenchHinged
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseFrame Then
                        wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseFrame = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseFrame
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseSill Then
                        wi.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseSill = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseSill
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsVinyl Then
                        wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsVinyl = False
                    End If
                    bUseCondition = Not wi.CF_IsVinyl
                End If
            End If
            ' Alternative D of the second group: a folding door or window instead of the
            ' exterior-door and French-hinged checks.
            If Not bUseCondition Then
                bUseCondition = (wi.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(wi.Q112_HardwareAccessories_DoorHardware))
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If bUseCondition Then
                    If wi.CFNotSet_IsFoldingDoorOrWindow Then
                        wi.CF_IsFoldingDoorOrWindow = CustomCondition("IsFoldingDoorOrWindow", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsFoldingDoorOrWindow = False
                    End If
                    bUseCondition = wi.CF_IsFoldingDoorOrWindow
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseFrame Then
                        wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseFrame = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseFrame
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseSill Then
                        wi.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseSill = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseSill
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsVinyl Then
                        wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsVinyl = False
                    End If
                    bUseCondition = Not wi.CF_IsVinyl
                End If
            End If
            ' Alternative E of the second group adds a not-vinyl check before the VistaLuxeAL
            ' check, unlike alternative E of the first group.
            If Not bUseCondition Then
                bUseCondition = (wi.QV112_HardwareAccessories_DoorHardwareAnswer = "Multi-Point Lock" AndAlso IsVisible(wi.Q112_HardwareAccessories_DoorHardware))
                bUseCondition = (bUseCondition AndAlso wi.QV113_HardwareAccessories_DoorHandleTypeAnswer = "Dallas")
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseFrame Then
                        wi.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseFrame = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseFrame
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsLooseSill Then
                        wi.CF_IsLooseSill = CustomCondition("IsLooseSill", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsLooseSill = False
                    End If
                    bUseCondition = Not wi.CF_IsLooseSill
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsPivotDoor Then
                        wi.CF_IsPivotDoor = CustomCondition("IsPivotDoor", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsPivotDoor = False
                    End If
                    bUseCondition = wi.CF_IsPivotDoor
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsVinyl Then
                        wi.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsVinyl = False
                    End If
                    bUseCondition = Not wi.CF_IsVinyl
                End If
                If bUseCondition Then
                    If wi.CFNotSet_IsVistaLuxeAL Then
                        wi.CF_IsVistaLuxeAL = CustomCondition("IsVistaLuxeAL", New CustomPricingConditionParam(pmCon, m_iPriceBookID))
                        wi.CFNotSet_IsVistaLuxeAL = False
                    End If
                    bUseCondition = Not wi.CF_IsVistaLuxeAL
                End If
            End If
            ' True only when one of the Dallas alternatives matched; otherwise the value from the
            ' first group, if any, stays in the container.
            If bUseCondition Then

                ' Set all 3 parameters for looking up the pricing attribute
                ' Set table to the table name set below
                ' Set the column parameter to 0 because there is only one measured values column
                ' Set the row parameters to the price selections made by the user

                ui_HW_COLOR = wi.QV107_HardwareAccessories_HardwareColorAnswer
                ui_HARDWARE = wi.QV112_HardwareAccessories_DoorHardwareAnswer
                ' The table is named explicitly here, while the first group searches across all
                ' tables with an empty name.
                strTableName = "Hardware - Swing Door 3-pt Multi-Pt Dallas 2017"
                ' The lookup uses the same colour and hardware row keys as the first group, but
                ' from this single table and with column key "0".
                dResult = DataAccess.LookupPricingAttr(strTableName, "0", ui_HW_COLOR, ui_HARDWARE, m_iPriceBookID)

                ' Set the priceMod variable to the value from the table
                priceMod = CSng(dResult)

                pmCon.SetPriceModValue("Hardware", dResult)
                ' The "=" operator marks this history entry as a replacement rather than an
                ' addition; here the total and the increment are the same amount.
                AddPricingHistory("Hardware", dResult, i, -1, -1, -1, "=", 86059, priceMod, False)


            End If
         Next
    End Sub

End Class
