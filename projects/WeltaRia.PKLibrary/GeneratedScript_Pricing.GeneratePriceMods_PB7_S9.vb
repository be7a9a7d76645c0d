' Sets bow and bay price modifiers in three passes over the pricing state. A first loop gives each
' mull a "Bow Post Charge" from one of three guarded rules, a middle section sets assembly-level
' bay charges on m_CommonPriceMods, and a last loop picks a "Base Price" for each window from
' dimensional price tables. Guards chain lazily cached custom conditions: while a CFNotSet_ flag
' is True, CustomCondition is called, its result is stored in the matching CF_ field and the flag
' is cleared, so later guards in the same call read the stored value. Each value written is also
' logged through AddPricingHistory with a numeric rule id.
Imports WeltaRia
Imports System.Math
Imports System.Double
Imports System.Single
Imports WeltaRia.VSAPKLibrary


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region "Pk57"
#Region "Bows and Bays"

#Region "PB7"

#Region "Scope 9"

    ''' <summary>
    ''' iMullCount bounds the mull loop, iWindowCount the window loop and iWindowsetCount the
    ''' windowset search. lWinInfos, lGaInfos and lWsInfos are read at index 0 after the mull loop
    ''' whatever the counts are, so each needs at least one element even when iMullCount is zero.
    ''' m_lMullPriceMods and m_lUnitPriceMods need at least iMullCount and iWindowCount entries,
    ''' paired by index with lMullInfos and lWinInfos.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S9(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Holds each price as it is looked up; dHold gets the same value and both are passed to
        ' AddPricingHistory, so the entry receives the price in two argument positions.
        Dim dReturnValue As Single
        Dim dHold As Single
        Dim oWinInfo As WindowInfo_PB7
        Dim oGrillAppInfo As GrilleAppInfo_PB7
        ' Starts as Nothing. The windowset search in the window loop replaces it only on a match,
        ' so a window found in no windowset keeps the index-0 windowset set after the mull loop,
        ' or the previous window's match.
        Dim oWSInfo As WindowSetInfo_PB7 = Nothing
        Dim oMullPM As PriceModContainer
        Dim oUnitPM As PriceModContainer
        Dim oMullInfo As MullInfo_PB7
        Dim sKey As String
        Dim sKeySuffix As String
        Dim sSeriesID As String
        Dim bCondition As Boolean
        Dim iMullIdx As Integer
        Dim iTempI As Integer
        Dim iTempWS As Integer


        ' Fixed at zero. It is both the mull loop start and the index of the single window, grille
        ' app and windowset that the mull and bay rules read.
        Dim iLowerLimit As Integer = 0

        ' For 0 To iMullCount - 1 runs no iterations when iMullCount is zero, and then no mull
        ' price mod is touched.
        For iMullIdx = iLowerLimit To iMullCount - 1
            ' The price mod container and the lMullInfos entry share this index, so both lists
            ' must be in the same mull order.
            oMullPM = m_lMullPriceMods.Item(iMullIdx)

            'Assign Structs
            oMullInfo = lMullInfos(iMullIdx)
            ' Each mull reads window 0, so the series ID passed to the bow post lookups is the
            ' same for every mull in the call.
            oWinInfo = lWinInfos(iLowerLimit)

            'Since this is a windowset scope we already assume only one window and one grille app
            oGrillAppInfo = lGaInfos(iLowerLimit)
            oWSInfo = lWsInfos(iLowerLimit)

            ';;'->CF Population Code
            If oMullInfo.CFNotSet_CustomHeight Then
                ' The condition is evaluated against this mull's price mod container and the price
                ' book. If the flag is already False on entry, CustomCondition is not called and
                ' the CF_ value already stored is used as it is.
                oMullInfo.CF_CustomHeight = CustomCondition("CustomHeight", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                oMullInfo.CFNotSet_CustomHeight = False
            End If
            ' Rule 85635 needs not CustomHeight, not IsVinyl, IsCasementBow, not IsStandardSizeBow
            ' and not IsComponentParts. Each nested If runs only while bCondition is still True,
            ' so the chain acts as a short-circuit AND and conditions after the first False are
            ' never evaluated here.
            bCondition = Not oMullInfo.CF_CustomHeight

            ';;'->If Logic
            If bCondition Then
                If oMullInfo.CFNotSet_IsVinyl Then
                    ' Reached only when CustomHeight is False; otherwise IsVinyl stays unevaluated
                    ' until a later chain needs it.
                    oMullInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oMullInfo.CF_IsVinyl
            End If

            ';;'->If Logic
            If bCondition Then
                If oMullInfo.CFNotSet_IsCasementBow Then
                    oMullInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsCasementBow = False
                End If
                bCondition = oMullInfo.CF_IsCasementBow
            End If

            ';;'->If Logic
            If bCondition Then
                If oMullInfo.CFNotSet_IsStandardSizeBow Then
                    oMullInfo.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsStandardSizeBow = False
                End If
                ' Negated: a standard size bow ends this chain and gets no standard-height post
                ' charge from this rule.
                bCondition = Not oMullInfo.CF_IsStandardSizeBow
            End If

            ';;'->If Logic
            If bCondition Then
                If oMullInfo.CFNotSet_IsComponentParts Then
                    oMullInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not oMullInfo.CF_IsComponentParts
            End If

            ';;'->If Logic
            If bCondition Then
                'Looks up Price Attribute 
                sSeriesID = CStr(oWinInfo.iSeriesID)
                ' The key is empty. LookupPricingAttr gets the key suffix, the fixed "0", window
                ' 0's series ID as text, that key and the price book ID.
                sKey = String.Empty
                sKeySuffix = "Bow Post Base Charge - std height 2017"
                ' DataAccess is reached through the VSAPKLibrary view of this object; DirectCast
                ' throws InvalidCastException if the object is not a VSAPKLibrary.
                dReturnValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sKeySuffix, "0", sSeriesID, sKey, m_iPriceBookID)
                dHold = dReturnValue
                oMullPM.SetPriceModValue("Bow Post Charge", dReturnValue)
                ' Mull entries put the mull index in the sixth argument and -1 in the third. The
                ' window loop puts its window index in the third instead, and the bay rules pass
                ' -1 in both.
                AddPricingHistory("Bow Post Charge", dReturnValue, -1, -1, CType(-1, SubUnitTypes), iMullIdx, "=", 85635, dHold, False)
            End If

            ';;'->If Logic
            bCondition = Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bCondition Then
                ' CustomHeight was evaluated at the top of this iteration, so here the flag is
                ' already cleared and only the cached value is read.
                If oMullInfo.CFNotSet_CustomHeight Then
                    oMullInfo.CF_CustomHeight = CustomCondition("CustomHeight", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_CustomHeight = False
                End If
                ' Rule 85635 needs CustomHeight False and this rule needs it True, so at most one
                ' of the two fires for a given mull.
                bCondition = oMullInfo.CF_CustomHeight
            End If

            ';;'->If Logic
            If bCondition Then
                If oMullInfo.CFNotSet_IsVinyl Then
                    oMullInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oMullInfo.CF_IsVinyl
            End If

            ';;'->If Logic
            If bCondition Then
                If oMullInfo.CFNotSet_IsCasementBow Then
                    oMullInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsCasementBow = False
                End If
                bCondition = oMullInfo.CF_IsCasementBow
            End If

            ';;'->If Logic
            If bCondition Then
                If oMullInfo.CFNotSet_IsStandardSizeBow Then
                    oMullInfo.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsStandardSizeBow = False
                End If
                bCondition = Not oMullInfo.CF_IsStandardSizeBow
            End If

            ';;'->If Logic
            If bCondition Then
                If oMullInfo.CFNotSet_IsComponentParts Then
                    oMullInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not oMullInfo.CF_IsComponentParts
            End If

            ';;'->If Logic
            If bCondition Then
                'Looks up Price Attribute 
                sSeriesID = CStr(oWinInfo.iSeriesID)
                sKey = String.Empty
                ' Same lookup shape as rule 85635 with a different key suffix, and it writes the
                ' same "Bow Post Charge" name.
                sKeySuffix = "Bow Post Base Charge - special height 2017"
                dReturnValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sKeySuffix, "0", sSeriesID, sKey, m_iPriceBookID)
                dHold = dReturnValue
                oMullPM.SetPriceModValue("Bow Post Charge", dReturnValue)
                AddPricingHistory("Bow Post Charge", dReturnValue, -1, -1, CType(-1, SubUnitTypes), iMullIdx, "=", 85636, dHold, False)
            End If

            ';;'->If Logic
            bCondition = oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bCondition Then
                If oMullInfo.CFNotSet_IsVinyl Then
                    oMullInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oMullInfo.CF_IsVinyl
            End If

            ';;'->If Logic
            If bCondition Then
                If oMullInfo.CFNotSet_IsCasementBow Then
                    oMullInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsCasementBow = False
                End If
                bCondition = oMullInfo.CF_IsCasementBow
            End If

            ';;'->If Logic
            If bCondition Then
                If oMullInfo.CFNotSet_IsComponentParts Then
                    oMullInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oMullPM, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not oMullInfo.CF_IsComponentParts
            End If

            ';;'->If Logic
            If bCondition Then
                'Looks up Price Attribute 
                dReturnValue = CustomValue("ReturnBowOversizedPostPrice", New CustomPricingValueParam(oMullPM, m_iPriceBookID))
                dHold = dReturnValue
                oMullPM.SetPriceModValue("Bow Post Charge", dReturnValue)
                AddPricingHistory("Bow Post Charge", dReturnValue, -1, -1, CType(-1, SubUnitTypes), iMullIdx, "=", 85637, dHold, False)
            End If

        Next

        'Assign Structs
        oWinInfo = lWinInfos(iLowerLimit)

        'Since this is a windowset scope we already assume only one window and one grille app
        oGrillAppInfo = lGaInfos(iLowerLimit)
        oWSInfo = lWsInfos(iLowerLimit)

        ';;'->CF Population Code
        If wrapProps.CFNotSet_IsVinyl Then
            ' Bay conditions are evaluated against m_CommonPriceMods and cached on wrapProps, so
            ' each is computed at most once per call for the whole assembly, not once per mull.
            wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsVinyl = False
        End If
        ' Rule 85638 sets "Bay Base Price" when the bay is not vinyl, is standard size and is not
        ' component parts.
        bCondition = Not wrapProps.CF_IsVinyl

        ';;'->If Logic
        If bCondition Then
            If wrapProps.CFNotSet_IsStandardSizeBay Then
                wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBay = False
            End If
            bCondition = wrapProps.CF_IsStandardSizeBay
        End If

        ';;'->If Logic
        If bCondition Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCondition = Not wrapProps.CF_IsComponentParts
        End If

        ';;'->If Logic
        If bCondition Then
            'Looks up Price Attribute 
            dReturnValue = CustomValue("ReturnStandardBayPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dHold = dReturnValue
            m_CommonPriceMods.SetPriceModValue("Bay Base Price", dReturnValue)
            ' Assembly-level entries pass -1 for both the window and the mull slots.
            AddPricingHistory("Bay Base Price", dReturnValue, -1, -1, CType(-1, SubUnitTypes), -1, "=", 85638, dHold, False)
        End If

        ';;'->CF Population Code
        If wrapProps.CFNotSet_IsCasementBay Then
            wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsCasementBay = False
        End If
        ' Rule 85640 is an OR of two AND chains: (IsCasementBay, not IsStandardSizeBay, not
        ' IsComponentParts) or (IsVinyl, IsCasementBay, not IsComponentParts). Example: a vinyl
        ' standard-size casement bay that is not component parts fails the first chain on
        ' IsStandardSizeBay and passes the second, so BowBayBaseCharge is applied.
        bCondition = wrapProps.CF_IsCasementBay

        ';;'->If Logic
        If bCondition Then
            If wrapProps.CFNotSet_IsStandardSizeBay Then
                wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBay = False
            End If
            bCondition = Not wrapProps.CF_IsStandardSizeBay
        End If

        ';;'->If Logic
        If bCondition Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCondition = Not wrapProps.CF_IsComponentParts
        End If

        ';;'->If Logic
        If Not bCondition Then
            ' Reached only when the first chain ended False. bCondition is rebuilt from scratch by
            ' this second chain, starting with IsVinyl.
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bCondition = wrapProps.CF_IsVinyl

            ';;'->If Logic
            If bCondition Then
                If wrapProps.CFNotSet_IsCasementBay Then
                    wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBay = False
                End If
                bCondition = wrapProps.CF_IsCasementBay
            End If

            ';;'->If Logic
            If bCondition Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not wrapProps.CF_IsComponentParts
            End If
        End If

        ';;'->If Logic
        If bCondition Then
            'Looks up Price Attribute 
            dReturnValue = CustomValue("BowBayBaseCharge", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dHold = dReturnValue
            ' A backslash is literal in a Visual Basic string, so the mod name is exactly Bow\Bay
            ' Base Charge. Rule 85641 below writes the same name.
            m_CommonPriceMods.SetPriceModValue("Bow\Bay Base Charge", dReturnValue)
            AddPricingHistory("Bow\Bay Base Charge", dReturnValue, -1, -1, CType(-1, SubUnitTypes), -1, "=", 85640, dHold, False)
        End If

        ';;'->CF Population Code
        If wrapProps.CFNotSet_IsDoubleHungBay Then
            wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsDoubleHungBay = False
        End If
        ' Rule 85641 is an OR of four chains: double hung bay or single hung bay, each either not
        ' standard size or vinyl, and always not component parts. Each If Not bCondition block is
        ' tried only when every chain before it ended False, so once one chain passes the rest are
        ' skipped.
        bCondition = wrapProps.CF_IsDoubleHungBay

        ';;'->If Logic
        If bCondition Then
            If wrapProps.CFNotSet_IsStandardSizeBay Then
                wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBay = False
            End If
            bCondition = Not wrapProps.CF_IsStandardSizeBay
        End If

        ';;'->If Logic
        If bCondition Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCondition = Not wrapProps.CF_IsComponentParts
        End If

        ';;'->If Logic
        If Not bCondition Then
            ' Alternative for vinyl double hung bays, where standard size does not matter.
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bCondition = wrapProps.CF_IsVinyl

            ';;'->If Logic
            If bCondition Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bCondition = wrapProps.CF_IsDoubleHungBay
            End If

            ';;'->If Logic
            If bCondition Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not wrapProps.CF_IsComponentParts
            End If
        End If

        ';;'->If Logic
        If Not bCondition Then
            ' Single hung alternatives repeat the double hung pair with IsSingleHungBay in place
            ' of IsDoubleHungBay. Example: a non-vinyl standard-size single hung bay fails all
            ' four chains, so no charge is written by this rule.
            If wrapProps.CFNotSet_IsSingleHungBay Then
                wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsSingleHungBay = False
            End If
            bCondition = wrapProps.CF_IsSingleHungBay

            ';;'->If Logic
            If bCondition Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                bCondition = Not wrapProps.CF_IsStandardSizeBay
            End If

            ';;'->If Logic
            If bCondition Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not wrapProps.CF_IsComponentParts
            End If
        End If

        ';;'->If Logic
        If Not bCondition Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bCondition = wrapProps.CF_IsVinyl

            ';;'->If Logic
            If bCondition Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bCondition = wrapProps.CF_IsSingleHungBay
            End If

            ';;'->If Logic
            If bCondition Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not wrapProps.CF_IsComponentParts
            End If
        End If

        ';;'->If Logic
        If bCondition Then
            'Looks up Price Attribute 
            sSeriesID = CStr(oWinInfo.iSeriesID)
            sKey = String.Empty
            sKeySuffix = "Bay Base Charge DH 2017"
            ' The series ID comes from window 0, reassigned after the mull loop.
            dReturnValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sKeySuffix, "0", sSeriesID, sKey, m_iPriceBookID)
            dHold = dReturnValue
            ' If both 85640 and 85641 pass, this write is made after BowBayBaseCharge's, under the
            ' same name.
            m_CommonPriceMods.SetPriceModValue("Bow\Bay Base Charge", dReturnValue)
            AddPricingHistory("Bow\Bay Base Charge", dReturnValue, -1, -1, CType(-1, SubUnitTypes), -1, "=", 85641, dHold, False)
        End If

        ' Per-window pass; it runs nothing when iWindowCount is zero. The unit price mod
        ' container, the window info and the grille app info are all taken at this index.
        For iTempI = 0 To iWindowCount - 1
            oUnitPM = m_lUnitPriceMods.Item(iTempI)

            'Assign Structs
            oWinInfo = lWinInfos(iTempI)
            oGrillAppInfo = lGaInfos(iTempI)

            'Assign Structs for the Unit script
            For iTempWS = 0 To iWindowsetCount - 1
                ' Takes the first windowset whose Windows collection contains this window and
                ' stops searching. With no match, oWSInfo keeps its earlier value.
                If lWsInfos(iTempWS).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWSInfo = lWsInfos(iTempWS)
                    Exit For
                End If
            Next

            ';;'->If Logic
            bCondition = oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bCondition Then
                If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                    ' Window conditions use the window's own price mod container and are cached on
                    ' oWinInfo, so IsLooseGlass and UseStandardVinylBasePrice evaluated for one
                    ' rule are reused by the later rules for the same window.
                    oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bCondition = oWinInfo.CF_IsCasementAwningTransom
            End If

            ';;'->If Logic
            If bCondition Then
                If oWinInfo.CFNotSet_IsKlearVue Then
                    oWinInfo.CF_IsKlearVue = CustomCondition("IsKlearVue", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsKlearVue = False
                End If
                bCondition = Not oWinInfo.CF_IsKlearVue
            End If

            ';;'->If Logic
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWinInfo.CF_IsLooseGlass
            End If

            ';;'->If Logic
            If bCondition Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = oWinInfo.CF_UseStandardVinylBasePrice
            End If

            ';;'->If Logic
            If bCondition Then
                'Looks up Price Attribute 
                dReturnValue = DimensionalLookup(oUnitPM.ContainingUnit, Nothing, DimensionSets.Transom, False, Data.RoundFirst.Width, "LatitudeCSTransomBasePrices", 0)
                dHold = dReturnValue
                oUnitPM.SetPriceModValue("Base Price", dReturnValue)
                ' The window index goes in the third argument, tying the history entry to this
                ' window.
                AddPricingHistory("Base Price", dReturnValue, iTempI, -1, CType(-1, SubUnitTypes), -1, "=", 85666, dHold, False)
            End If

            ';;'->If Logic
            bCondition = oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bCondition Then
                If oWinInfo.CFNotSet_IsCasement Then
                    oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasement = False
                End If
                bCondition = oWinInfo.CF_IsCasement
            End If

            ';;'->If Logic
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWinInfo.CF_IsLooseGlass
            End If

            ';;'->If Logic
            If bCondition Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = oWinInfo.CF_UseStandardVinylBasePrice
            End If

            ';;'->If Logic
            If Not bCondition Then
                ' Reached only when the casement chain ended False; bCondition is rebuilt from
                ' product type, series and size before the casement bay check.
                bCondition = oWinInfo.iPType = ProductTypes.Bow AndAlso oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCasementBay Then
                        oWinInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementBay = False
                    End If
                    bCondition = oWinInfo.CF_IsCasementBay
                End If

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            ';;'->If Logic
            If Not bCondition Then
                ' Third alternative: only the series is tested before IsCasementBow, so an
                ' oversized series 32 casement bow can still pass.
                bCondition = oWinInfo.iSeriesID = 32

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCasementBow Then
                        oWinInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementBow = False
                    End If
                    bCondition = oWinInfo.CF_IsCasementBow
                End If

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            ';;'->If Logic
            If bCondition Then
                'Looks up Price Attribute 
                dReturnValue = DimensionalLookup(oUnitPM.ContainingUnit, Nothing, DimensionSets.Transom, False, Data.RoundFirst.Height, "LatitudeCSBasePrices", 0)
                ' All four window rules write "Base Price". When more than one passes for a
                ' window, the write from the rule later in this loop is made last.
                dHold = dReturnValue
                oUnitPM.SetPriceModValue("Base Price", dReturnValue)
                AddPricingHistory("Base Price", dReturnValue, iTempI, -1, CType(-1, SubUnitTypes), -1, "=", 85667, dHold, False)
            End If

            ';;'->If Logic
            bCondition = oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bCondition Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bCondition = oWinInfo.CF_IsCasementAwningPicture
            End If

            ';;'->If Logic
            If bCondition Then
                If oWinInfo.CFNotSet_IsKlearVue Then
                    oWinInfo.CF_IsKlearVue = CustomCondition("IsKlearVue", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsKlearVue = False
                End If
                bCondition = Not oWinInfo.CF_IsKlearVue
            End If

            ';;'->If Logic
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWinInfo.CF_IsLooseGlass
            End If

            ';;'->If Logic
            If bCondition Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = oWinInfo.CF_UseStandardVinylBasePrice
            End If

            ';;'->If Logic
            If Not bCondition Then
                ' Second chain: base product type TransomSidelight, series 32, and a center
                ' picture answer of "Yes" whose question is visible. It is tested on iBasePType,
                ' not iPType.
                bCondition = oWinInfo.iBasePType = ProductTypes.TransomSidelight AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV18_Unit_CenterPictureAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q18_Unit_CenterPicture)
                ' Each line ANDs onto the result so far, so once bCondition is False the later
                ' comparisons and IsVisible calls are skipped.
                bCondition = bCondition AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"

                ';;'->If Logic
                If bCondition Then
                    ' Both fallback chains of this rule end with IsCasementBay, not IsLooseGlass
                    ' and UseStandardVinylBasePrice, reusing values cached by earlier rules for
                    ' this window.
                    If oWinInfo.CFNotSet_IsCasementBay Then
                        oWinInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementBay = False
                    End If
                    bCondition = oWinInfo.CF_IsCasementBay
                End If

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            ';;'->If Logic
            If Not bCondition Then
                ' Third chain: series 32 with a visible frame width strictly above 36 (36.0 fails,
                ' 36.5 passes), hinging "S" and center picture "No", each with its question
                ' visible, and not Oversized.
                bCondition = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.DV19_FrameWidthValue > 36.0F AndAlso IsVisible(oWinInfo.D19_FrameWidthFree)
                bCondition = bCondition AndAlso oWinInfo.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging)
                bCondition = bCondition AndAlso oWinInfo.QV18_Unit_CenterPictureAnswer = "No" AndAlso IsVisible(oWinInfo.Q18_Unit_CenterPicture)
                bCondition = bCondition AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCasementBay Then
                        oWinInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementBay = False
                    End If
                    bCondition = oWinInfo.CF_IsCasementBay
                End If

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If

                ';;'->If Logic
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If

            ';;'->If Logic
            If bCondition Then
                'Looks up Price Attribute 
                dReturnValue = DimensionalLookup(oUnitPM.ContainingUnit, Nothing, DimensionSets.Transom, False, Data.RoundFirst.Width, "LatitudeCS-AWPictureBasePrices", 0)
                dHold = dReturnValue
                oUnitPM.SetPriceModValue("Base Price", dReturnValue)
                AddPricingHistory("Base Price", dReturnValue, iTempI, -1, CType(-1, SubUnitTypes), -1, "=", 85668, dHold, False)
            End If

            ';;'->If Logic
            bCondition = oWinInfo.iSeriesID = 32 AndAlso Not oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bCondition Then
                If oWinInfo.CFNotSet_IsAwning Then
                    oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsAwning = False
                End If
                bCondition = oWinInfo.CF_IsAwning
            End If

            ';;'->If Logic
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWinInfo.CF_IsLooseGlass
            End If

            ';;'->If Logic
            If bCondition Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPM, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = oWinInfo.CF_UseStandardVinylBasePrice
            End If

            ';;'->If Logic
            If bCondition Then
                'Looks up Price Attribute 
                dReturnValue = DimensionalLookup(oUnitPM.ContainingUnit, Nothing, DimensionSets.Transom, False, Data.RoundFirst.Height, "LatitudeAWBasePrices", 0)
                dHold = dReturnValue
                oUnitPM.SetPriceModValue("Base Price", dReturnValue)
                AddPricingHistory("Base Price", dReturnValue, iTempI, -1, CType(-1, SubUnitTypes), -1, "=", 85669, dHold, False)
            End If

        Next


    End Sub

#End Region


#Region "Scope 40"

#End Region

#End Region

#Region "PB8"

#End Region

#End Region
#End Region

End Class
