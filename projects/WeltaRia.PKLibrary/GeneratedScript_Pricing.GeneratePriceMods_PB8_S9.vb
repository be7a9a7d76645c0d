' Sets bow, bay and base-price modifiers for one wrapped assembly by running a fixed list of
' pricing rules, first over each mull, then over the wrap as a whole, then over each window. Each
' rule folds a chain of tests into one Boolean, and custom conditions are evaluated through
' CustomCondition only when the chain reaches them. Their results are cached on the mull, wrap or
' window info object behind a CFNotSet flag, so later rules reuse them. A rule that holds computes
' a charge from a pricing-attribute lookup, a named custom value or a dimensional table. It stores
' the charge under a fixed name in m_lMullPriceMods, m_CommonPriceMods or m_lUnitPriceMods and
' records it with AddPricingHistory. When several rules of a group hold, each calls
' SetPriceModValue with the same name, so the order of the rule blocks decides which call comes
' last.
Imports WeltaRia.Data
Imports WeltaRia
#If Not PK_PREJIT Then
Imports ZALDETIA.Logging
#End If

Partial Public Class GeneratedScript_Pricing
Inherits NonCS_Pricing


    ''' <summary>
    ''' iMullCount and iWindowCount bound the loops over m_lMullPriceMods/lMullInfos and
    ''' m_lUnitPriceMods/lWinInfos/lGaInfos, and these must be at least that long. iWindowsetCount
    ''' bounds the search through lWsInfos. lWinInfos, lGaInfos and lWsInfos are read at index 0
    ''' unconditionally, so each needs at least one element even when iMullCount is zero.
    ''' </summary>
    <JitInPKCaching()> Private Sub GeneratePriceMods_PB8_S9(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos As GlassInfo_PB8()(), ByVal lSlabInfos As SlabInfo_PB8()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB8()())

        ' dModCharge holds the charge a rule computes; dTemp is a copy of it, and
        ' AddPricingHistory receives both.
        Dim dTemp As Single, dModCharge As Single
        Dim oGaInfo As GrilleAppInfo_PB8
        Dim oMullPriceMods As PriceModContainer
        Dim oMullInfo As MullInfo_PB8
        Dim sSeries As String, sColor As String, sPart As String
        ' bCondition carries a rule's result through its chain: each step runs only while it is
        ' still True, so a False step skips every later CustomCondition call of that chain.
        Dim bCondition As Boolean
        Dim oUnitPriceMods As PriceModContainer
        Dim oWinInfo As WindowInfo_PB8
        ' Set to lWsInfos(0) in the mull loop and after it. In the window loop it keeps its
        ' previous value when no window set contains the window.
        Dim oWsInfo As WindowSetInfo_PB8 = Nothing


        ' One pass per mull: three rules may each set the mull's "Bow Post Charge". With
        ' iMullCount 0 the body never runs.
        For iMullIdx As Integer = 0 To iMullCount - 1

            ' The container and the info share iMullIdx. Every CustomCondition call for this mull
            ' receives this same container, the one the rules write to.
            oMullPriceMods = m_lMullPriceMods(iMullIdx)
            oMullInfo = lMullInfos(iMullIdx)
            ' Mull rules read window data from the first window only: every mull uses
            ' lWinInfos(0)'s series ID and nominal-size answer.
            oWinInfo = lWinInfos(0)
            oGaInfo = lGaInfos(0)
            oWsInfo = lWsInfos(0)

            ' CustomCondition runs only while CFNotSet_CustomHeight is True, and the flag is then
            ' cleared. Every later rule for this mull reads CF_CustomHeight instead of evaluating
            ' the condition again, and every CF_ field below follows the same pattern.
            If oMullInfo.CFNotSet_CustomHeight Then
                oMullInfo.CF_CustomHeight = CustomCondition("CustomHeight", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                oMullInfo.CFNotSet_CustomHeight = False
            End If
            ' Standard-height post rule: not custom height, not vinyl, casement bow, not
            ' standard-size bow and not component parts, tested in that order.
            bCondition = Not oMullInfo.CF_CustomHeight
            If bCondition Then
                If oMullInfo.CFNotSet_IsVinyl Then
                    oMullInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oMullInfo.CF_IsVinyl
            End If
            If bCondition Then
                If oMullInfo.CFNotSet_IsCasementBow Then
                    oMullInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsCasementBow = False
                End If
                bCondition = oMullInfo.CF_IsCasementBow
            End If
            If bCondition Then
                If oMullInfo.CFNotSet_IsStandardSizeBow Then
                    oMullInfo.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsStandardSizeBow = False
                End If
                bCondition = Not oMullInfo.CF_IsStandardSizeBow
            End If
            If bCondition Then
                If oMullInfo.CFNotSet_IsComponentParts Then
                    oMullInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not oMullInfo.CF_IsComponentParts
            End If
            ' CStr makes the numeric series the lookup key. For example, a first window with
            ' iSeriesID 32 looks the part up under "32", with an empty color and "0" as the second
            ' argument, in price book m_iPriceBookID.
            If bCondition Then

                sSeries = CStr(oWinInfo.iSeriesID)
                sColor = String.Empty
                sPart = "Bow Post Base Charge - std height 2017"
                dModCharge = DataAccess.LookupPricingAttr(sPart, "0", sSeries, sColor, m_iPriceBookID)
                dTemp = dModCharge

                ' This rule and the special-height rule never both hold, since one needs
                ' CF_CustomHeight False and the other True. The oversized rule below can still
                ' hold afterwards and then calls SetPriceModValue again with the same name.
                oMullPriceMods.SetPriceModValue("Bow Post Charge", dModCharge)

                ' Mull history entries put iMullIdx in the sixth argument and -1 in the third. The
                ' number after "=" differs for each rule in this method.
                Me.AddPricingHistory("Bow Post Charge", dModCharge, -1, -1, CType(-1, SubUnitTypes), iMullIdx, "=", 87875, dTemp, False)

            End If


            ' Special-height rule: the first window is not "Oversized" and the mull has a custom
            ' height. The rest of the chain matches the standard-height rule, and values cached by
            ' that rule are reused without a new CustomCondition call.
            bCondition = oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCondition Then
                If oMullInfo.CFNotSet_CustomHeight Then
                    oMullInfo.CF_CustomHeight = CustomCondition("CustomHeight", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_CustomHeight = False
                End If
                bCondition = oMullInfo.CF_CustomHeight
            End If
            If bCondition Then
                If oMullInfo.CFNotSet_IsVinyl Then
                    oMullInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oMullInfo.CF_IsVinyl
            End If
            If bCondition Then
                If oMullInfo.CFNotSet_IsCasementBow Then
                    oMullInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsCasementBow = False
                End If
                bCondition = oMullInfo.CF_IsCasementBow
            End If
            If bCondition Then
                If oMullInfo.CFNotSet_IsStandardSizeBow Then
                    oMullInfo.CF_IsStandardSizeBow = CustomCondition("IsStandardSizeBow", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsStandardSizeBow = False
                End If
                bCondition = Not oMullInfo.CF_IsStandardSizeBow
            End If
            If bCondition Then
                If oMullInfo.CFNotSet_IsComponentParts Then
                    oMullInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not oMullInfo.CF_IsComponentParts
            End If
            If bCondition Then

                ' Same lookup as the standard-height rule with the same series, empty color and
                ' "0" argument; only the part name differs.
                sSeries = CStr(oWinInfo.iSeriesID)
                sColor = String.Empty
                sPart = "Bow Post Base Charge - special height 2017"
                dModCharge = DataAccess.LookupPricingAttr(sPart, "0", sSeries, sColor, m_iPriceBookID)
                dTemp = dModCharge

                oMullPriceMods.SetPriceModValue("Bow Post Charge", dModCharge)

                Me.AddPricingHistory("Bow Post Charge", dModCharge, -1, -1, CType(-1, SubUnitTypes), iMullIdx, "=", 87876, dTemp, False)

            End If


            ' Oversized rule: the first window is "Oversized", the mull is not vinyl, is a
            ' casement bow and is not component parts. There is no custom-height or standard-size
            ' test, so a mull can pass the standard-height rule as well, and this call then comes
            ' last.
            bCondition = oWinInfo.QV17_Unit_NominalSizeAnswer = "Oversized"
            If bCondition Then
                If oMullInfo.CFNotSet_IsVinyl Then
                    oMullInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsVinyl = False
                End If
                bCondition = Not oMullInfo.CF_IsVinyl
            End If
            If bCondition Then
                If oMullInfo.CFNotSet_IsCasementBow Then
                    oMullInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsCasementBow = False
                End If
                bCondition = oMullInfo.CF_IsCasementBow
            End If
            If bCondition Then
                If oMullInfo.CFNotSet_IsComponentParts Then
                    oMullInfo.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(oMullPriceMods, m_iPriceBookID))
                    oMullInfo.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not oMullInfo.CF_IsComponentParts
            End If
            ' Example: a mull with CustomHeight False, IsVinyl False, IsCasementBow True,
            ' IsStandardSizeBow False, IsComponentParts False and an oversized first window. The
            ' first rule sets the std-height lookup, the second stops at its first test, and this
            ' rule sets the custom value last.
            If bCondition Then

                ' The charge comes from the named custom value evaluated against this mull's
                ' container rather than from a part lookup.
                dModCharge = CustomValue("ReturnBowOversizedPostPrice", New CustomPricingValueParam(oMullPriceMods, m_iPriceBookID))
                dTemp = dModCharge

                oMullPriceMods.SetPriceModValue("Bow Post Charge", dModCharge)

                Me.AddPricingHistory("Bow Post Charge", dModCharge, -1, -1, CType(-1, SubUnitTypes), iMullIdx, "=", 87877, dTemp, False)

            End If
        Next

        ' Reloads index 0 so the wrap rules below see the first window even when the mull loop
        ' never ran. An empty lWinInfos raises IndexOutOfRangeException here.
        oWinInfo = lWinInfos(0)
        oGaInfo = lGaInfos(0)
        oWsInfo = lWsInfos(0)


        ' Wrap rules cache their flags on wrapProps and use m_CommonPriceMods both as condition
        ' context and as target, so their charges apply once to the whole assembly rather than per
        ' mull or window.
        If wrapProps.CFNotSet_IsVinyl Then
            wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsVinyl = False
        End If
        ' Standard bay rule: not vinyl, standard-size bay and not component parts. It sets "Bay
        ' Base Price", a name no other rule in this method writes.
        bCondition = Not wrapProps.CF_IsVinyl
        If bCondition Then
            If wrapProps.CFNotSet_IsStandardSizeBay Then
                wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBay = False
            End If
            bCondition = wrapProps.CF_IsStandardSizeBay
        End If
        If bCondition Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCondition = Not wrapProps.CF_IsComponentParts
        End If
        If bCondition Then

            ' The bay price is a named custom value evaluated against the common container.
            dModCharge = CustomValue("ReturnStandardBayPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dTemp = dModCharge

            m_CommonPriceMods.SetPriceModValue("Bay Base Price", dModCharge)

            ' Wrap history entries pass -1 for both the window (third) and mull (sixth) arguments.
            Me.AddPricingHistory("Bay Base Price", dModCharge, -1, -1, CType(-1, SubUnitTypes), -1, "=", 87878, dTemp, False)

        End If

        ' First of two alternatives for "Bow\Bay Base Charge": a casement bay that is not standard
        ' size and not component parts.
        If wrapProps.CFNotSet_IsCasementBay Then
            wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsCasementBay = False
        End If
        bCondition = wrapProps.CF_IsCasementBay
        If bCondition Then
            If wrapProps.CFNotSet_IsStandardSizeBay Then
                wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBay = False
            End If
            bCondition = Not wrapProps.CF_IsStandardSizeBay
        End If
        If bCondition Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCondition = Not wrapProps.CF_IsComponentParts
        End If
        ' Runs only when the first alternative failed and restarts from CF_IsVinyl, so the rule is
        ' (casement, non-standard, non-component) or (vinyl, casement, non-component). A vinyl
        ' casement bay of standard size therefore still matches through the second alternative.
        If Not bCondition Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bCondition = wrapProps.CF_IsVinyl
            If bCondition Then
                If wrapProps.CFNotSet_IsCasementBay Then
                    wrapProps.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsCasementBay = False
                End If
                bCondition = wrapProps.CF_IsCasementBay
            End If
            If bCondition Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not wrapProps.CF_IsComponentParts
            End If
        End If
        If bCondition Then

            ' The double-hung/single-hung rule below writes the same name afterwards, so when both
            ' rules hold its SetPriceModValue call is the later one.
            dModCharge = CustomValue("BowBayBaseCharge", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            dTemp = dModCharge

            m_CommonPriceMods.SetPriceModValue("Bow\Bay Base Charge", dModCharge)

            Me.AddPricingHistory("Bow\Bay Base Charge", dModCharge, -1, -1, CType(-1, SubUnitTypes), -1, "=", 87880, dTemp, False)

        End If

        ' Four alternatives, each tried only if every earlier one failed: double-hung
        ' non-standard, vinyl double-hung, single-hung non-standard and vinyl single-hung. Each
        ' also requires not component parts.
        If wrapProps.CFNotSet_IsDoubleHungBay Then
            wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsDoubleHungBay = False
        End If
        bCondition = wrapProps.CF_IsDoubleHungBay
        If bCondition Then
            If wrapProps.CFNotSet_IsStandardSizeBay Then
                wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsStandardSizeBay = False
            End If
            bCondition = Not wrapProps.CF_IsStandardSizeBay
        End If
        If bCondition Then
            If wrapProps.CFNotSet_IsComponentParts Then
                wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsComponentParts = False
            End If
            bCondition = Not wrapProps.CF_IsComponentParts
        End If
        If Not bCondition Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bCondition = wrapProps.CF_IsVinyl
            If bCondition Then
                If wrapProps.CFNotSet_IsDoubleHungBay Then
                    wrapProps.CF_IsDoubleHungBay = CustomCondition("IsDoubleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsDoubleHungBay = False
                End If
                bCondition = wrapProps.CF_IsDoubleHungBay
            End If
            If bCondition Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Third alternative, reached only after both double-hung alternatives failed; same pattern
        ' as the first, for single-hung bays.
        If Not bCondition Then
            If wrapProps.CFNotSet_IsSingleHungBay Then
                wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsSingleHungBay = False
            End If
            bCondition = wrapProps.CF_IsSingleHungBay
            If bCondition Then
                If wrapProps.CFNotSet_IsStandardSizeBay Then
                    wrapProps.CF_IsStandardSizeBay = CustomCondition("IsStandardSizeBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsStandardSizeBay = False
                End If
                bCondition = Not wrapProps.CF_IsStandardSizeBay
            End If
            If bCondition Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not wrapProps.CF_IsComponentParts
            End If
        End If
        ' Example: a non-vinyl single-hung bay of standard size fails all four alternatives. The
        ' first two need double-hung, the third needs non-standard and this one needs vinyl, so
        ' this rule sets no charge.
        If Not bCondition Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bCondition = wrapProps.CF_IsVinyl
            If bCondition Then
                If wrapProps.CFNotSet_IsSingleHungBay Then
                    wrapProps.CF_IsSingleHungBay = CustomCondition("IsSingleHungBay", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsSingleHungBay = False
                End If
                bCondition = wrapProps.CF_IsSingleHungBay
            End If
            If bCondition Then
                If wrapProps.CFNotSet_IsComponentParts Then
                    wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                    wrapProps.CFNotSet_IsComponentParts = False
                End If
                bCondition = Not wrapProps.CF_IsComponentParts
            End If
        End If
        If bCondition Then

            ' Uses the first window's series for a wrap-wide charge; double-hung and single-hung
            ' bays share this one part name.
            sSeries = CStr(oWinInfo.iSeriesID)
            sColor = String.Empty
            sPart = "Bay Base Charge DH 2017"
            dModCharge = DataAccess.LookupPricingAttr(sPart, "0", sSeries, sColor, m_iPriceBookID)
            dTemp = dModCharge

            m_CommonPriceMods.SetPriceModValue("Bow\Bay Base Charge", dModCharge)

            Me.AddPricingHistory("Bow\Bay Base Charge", dModCharge, -1, -1, CType(-1, SubUnitTypes), -1, "=", 87881, dTemp, False)

        End If

        ' Window pass: up to four rules may set this unit's "Base Price", each from its own
        ' dimensional table. Every chain here starts with plain field tests including iSeriesID =
        ' 32, so a window of another series triggers no CustomCondition call and gets no base
        ' price.
        For iWinIdx As Integer = 0 To iWindowCount - 1

            ' Unit containers, window infos and grille infos share iWinIdx, so m_lUnitPriceMods
            ' and lGaInfos need at least iWindowCount entries.
            oUnitPriceMods = m_lUnitPriceMods(iWinIdx)
            oWinInfo = lWinInfos(iWinIdx)
            oGaInfo = lGaInfos(iWinIdx)

            ' Linear search for the first window set whose Windows collection contains this
            ' window. With no match, oWsInfo keeps the set from the previous window, or
            ' lWsInfos(0) for the first window.
            For iWsInfoIdx As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWsInfoIdx).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iWsInfoIdx)
                    Exit For
                End If
            Next

            ' Transom rule: series 32, not oversized, casement/awning transom, not KlearVue, not
            ' loose glass, and the standard vinyl base price applies.
            bCondition = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCondition Then
                If oWinInfo.CFNotSet_IsCasementAwningTransom Then
                    oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningTransom = False
                End If
                bCondition = oWinInfo.CF_IsCasementAwningTransom
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsKlearVue Then
                    oWinInfo.CF_IsKlearVue = CustomCondition("IsKlearVue", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsKlearVue = False
                End If
                bCondition = Not oWinInfo.CF_IsKlearVue
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = oWinInfo.CF_UseStandardVinylBasePrice
            End If
            If bCondition Then

                ' Looks up the unit by its base dimension set in the transom table. This rule and
                ' the picture rule pass RoundFirst.Divisor; the casement and awning rules pass
                ' RoundFirst.None.
                dModCharge = DimensionalLookup(oUnitPriceMods.ContainingUnit, Nothing, DimensionSets.Base, False, Data.RoundFirst.Divisor, "LatitudeCSTransomBasePrices", 0)
                dTemp = dModCharge

                oUnitPriceMods.SetPriceModValue("Base Price", dModCharge)

                ' Window history entries carry iWinIdx in the third argument and -1 in the sixth.
                Me.AddPricingHistory("Base Price", dModCharge, iWinIdx, -1, CType(-1, SubUnitTypes), -1, "=", 87882, dTemp, False)

            End If


            ' Casement base-price rule with three alternatives, each also needing not loose glass
            ' and the standard vinyl base price. They are a non-oversized casement, a
            ' non-oversized casement bay whose iPType is 3, or a series-32 casement bow.
            bCondition = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCondition Then
                If oWinInfo.CFNotSet_IsCasement Then
                    oWinInfo.CF_IsCasement = CustomCondition("IsCasement", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasement = False
                End If
                bCondition = oWinInfo.CF_IsCasement
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = oWinInfo.CF_UseStandardVinylBasePrice
            End If
            ' Reached only when the first alternative failed. bCondition is recomputed from plain
            ' fields before any cached condition is read.
            If Not bCondition Then
                bCondition = oWinInfo.iPType = 3 AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCasementBay Then
                        oWinInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementBay = False
                    End If
                    bCondition = oWinInfo.CF_IsCasementBay
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' The bow alternative has no "Oversized" test, unlike every other window alternative
            ' here, so an oversized casement bow still gets a base price from this table.
            If Not bCondition Then
                bCondition = oWinInfo.iSeriesID = 32
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCasementBow Then
                        oWinInfo.CF_IsCasementBow = CustomCondition("IsCasementBow", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementBow = False
                    End If
                    bCondition = oWinInfo.CF_IsCasementBow
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            If bCondition Then

                dModCharge = DimensionalLookup(oUnitPriceMods.ContainingUnit, Nothing, DimensionSets.Base, False, Data.RoundFirst.None, "LatitudeCSBasePrices", 0)
                dTemp = dModCharge

                oUnitPriceMods.SetPriceModValue("Base Price", dModCharge)

                Me.AddPricingHistory("Base Price", dModCharge, iWinIdx, -1, CType(-1, SubUnitTypes), -1, "=", 87883, dTemp, False)

            End If


            ' Picture base-price rule with three alternatives: a non-oversized casement/awning
            ' picture without KlearVue; a casement bay with iBasePType 4 and center picture "Yes";
            ' or a casement bay wider than 36 with hinging "S" and center picture "No". All
            ' require not loose glass and the standard vinyl base price.
            bCondition = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCondition Then
                If oWinInfo.CFNotSet_IsCasementAwningPicture Then
                    oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCasementAwningPicture = False
                End If
                bCondition = oWinInfo.CF_IsCasementAwningPicture
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsKlearVue Then
                    oWinInfo.CF_IsKlearVue = CustomCondition("IsKlearVue", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsKlearVue = False
                End If
                bCondition = Not oWinInfo.CF_IsKlearVue
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = oWinInfo.CF_UseStandardVinylBasePrice
            End If
            If Not bCondition Then
                ' Each answer test is paired with IsVisible on its question, so a stored "Yes" on
                ' a hidden question does not satisfy this branch.
                bCondition = oWinInfo.iBasePType = 4 AndAlso oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV18_Unit_CenterPictureAnswer = "Yes" AndAlso IsVisible(oWinInfo.Q18_Unit_CenterPicture)
                bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCasementBay Then
                        oWinInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementBay = False
                    End If
                    bCondition = oWinInfo.CF_IsCasementBay
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            If Not bCondition Then
                ' The width test is strict: a frame width of 36 fails this branch. A width of 37
                ' with visible hinging "S" and visible center picture "No" passes on to the
                ' casement-bay test.
                bCondition = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.DV19_FrameWidthValue > 36 AndAlso IsVisible(oWinInfo.D19_FrameWidthFree)
                bCondition = bCondition AndAlso oWinInfo.QV20_Unit_HingingAnswer = "S" AndAlso IsVisible(oWinInfo.Q20_Unit_Hinging)
                bCondition = bCondition AndAlso oWinInfo.QV18_Unit_CenterPictureAnswer = "No" AndAlso IsVisible(oWinInfo.Q18_Unit_CenterPicture)
                bCondition = bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCasementBay Then
                        oWinInfo.CF_IsCasementBay = CustomCondition("IsCasementBay", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCasementBay = False
                    End If
                    bCondition = oWinInfo.CF_IsCasementBay
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsLooseGlass Then
                        oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseGlass = False
                    End If
                    bCondition = Not oWinInfo.CF_IsLooseGlass
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                        oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                    End If
                    bCondition = oWinInfo.CF_UseStandardVinylBasePrice
                End If
            End If
            ' Writes the same "Base Price" name as the rules above. For a window that also matched
            ' an earlier rule, this call comes later.
            If bCondition Then

                dModCharge = DimensionalLookup(oUnitPriceMods.ContainingUnit, Nothing, DimensionSets.Base, False, Data.RoundFirst.Divisor, "LatitudeCS-AWPictureBasePrices", 0)
                dTemp = dModCharge

                oUnitPriceMods.SetPriceModValue("Base Price", dModCharge)

                Me.AddPricingHistory("Base Price", dModCharge, iWinIdx, -1, CType(-1, SubUnitTypes), -1, "=", 87884, dTemp, False)

            End If


            ' Awning rule: series 32, not oversized, awning, not loose glass, and the standard
            ' vinyl base price applies. It is the last rule in the loop, so its SetPriceModValue
            ' call follows any earlier match for this window.
            bCondition = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCondition Then
                If oWinInfo.CFNotSet_IsAwning Then
                    oWinInfo.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsAwning = False
                End If
                bCondition = oWinInfo.CF_IsAwning
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsLooseGlass Then
                    oWinInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseGlass = False
                End If
                bCondition = Not oWinInfo.CF_IsLooseGlass
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_UseStandardVinylBasePrice Then
                    oWinInfo.CF_UseStandardVinylBasePrice = CustomCondition("UseStandardVinylBasePrice", New CustomPricingConditionParam(oUnitPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_UseStandardVinylBasePrice = False
                End If
                bCondition = oWinInfo.CF_UseStandardVinylBasePrice
            End If
            If bCondition Then

                dModCharge = DimensionalLookup(oUnitPriceMods.ContainingUnit, Nothing, DimensionSets.Base, False, Data.RoundFirst.None, "LatitudeAWBasePrices", 0)
                dTemp = dModCharge

                oUnitPriceMods.SetPriceModValue("Base Price", dModCharge)

                Me.AddPricingHistory("Base Price", dModCharge, iWinIdx, -1, CType(-1, SubUnitTypes), -1, "=", 87885, dTemp, False)

            End If
        Next

    End Sub


End Class
