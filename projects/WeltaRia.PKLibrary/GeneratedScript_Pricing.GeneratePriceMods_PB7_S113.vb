' Applies a fixed sequence of push-out and energy-performance pricing rules to each window,
' changing values in the window's price mod container from m_lUnitPriceMods and, for energy
' performance, in each glass sub-unit container. Each rule tests question answers on the window or
' glass info together with named custom conditions. Each custom condition is cached on its info
' object through a CFNotSet_ flag, so it is asked once and reused by every later rule. A matching
' rule takes its value from CustomValue, a fixed number or DataAccess.LookupPricingAttr. It then
' either stores that value directly or multiplies it into the current price mod value, and records
' the step with AddPricingHistory. Rule order matters, because the multiplying rules scale
' whatever earlier rules left in the same price mod.
Imports System
Imports WeltaRia.DataAccessInterface
Imports ZALDETIA.ConfigTool
Imports WeltaRia.DataAccess


Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' Walks windows 0 to iWindowCount - 1, so m_lUnitPriceMods, lWinInfos and lGaInfos must each
    ''' hold at least that many entries. For each window, lGlassInfos(iWin) must line up by index
    ''' with the glass sub-units of that window's price mod container. Window sets are searched
    ''' among the first iWindowsetCount entries of lWsInfos. All results are side effects: price mod
    ''' values change in place and history rows are appended, and nothing is returned. When
    ''' iWindowCount is zero or less, the loop body never runs and nothing changes.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S113(ByVal iWindowCount As Int32, ByVal iMullCount As Int32, ByVal iWindowsetCount As Int32, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' Value applied by the current rule; every rule assigns it before reading it, so no rule
        ' sees a value left over from an earlier rule.
        Dim fResult As Single
        ' Copy of fResult taken before any multiplication by the stored price mod value, so the
        ' history row shows both the factor or looked-up amount and the final result.
        Dim fHistoryOriginalValue As Single

        Dim oQAnswer As GrilleAppInfo_PB7
        ' Keys for DataAccess.LookupPricingAttr. Each lookup rule sets the model key to a fixed
        ' text, the division key to a question answer of the window, and the product line key to
        ' String.Empty.
        Dim sMod_DivisionID As String
        Dim sMod_ProductLineID As String
        Dim sMod_ModelID As String

        ' Price mod container of the glass sub-unit handled in the inner loop; the
        ' energy-performance rule reads and writes this container instead of the window container.
        Dim oPriceMod As PriceModContainer
        ' Running result of the current rule. Each rule is an OR of AND chains. Within a chain,
        ' each further check runs only while this is still True. An If Not bConditionsMet block
        ' starts the next alternative, so the first alternative that matches decides and the later
        ' ones are skipped.
        Dim bConditionsMet As Boolean
        ' Price mod container of the current window; every window-level rule reads and writes its
        ' values by name here.
        Dim ouPriceMods As PriceModContainer
        Dim oWinInfo As WindowInfo_PB7
        ' Set to Nothing only once, before the window loop, and not cleared per window. When no
        ' window set contains the current window, it still holds the set found for an earlier
        ' window.
        Dim oWsInfo As WindowSetInfo_PB7 = Nothing
        ' Glass info paired by index with the current glass sub-unit; it carries that glass's
        ' answers and its cached custom conditions.
        Dim oQSubUnitAnswer As GlassInfo_PB7

        ' Windows are priced one at a time; each rule reads only the current window's container
        ' and info, and custom condition results are cached on that window's own info object.
        For iWin As Integer = 0 To iWindowCount - 1

            ' The container and both info objects are fetched with the same index, so these arrays
            ' must be aligned window by window.
            ouPriceMods = m_lUnitPriceMods(iWin)
            oWinInfo = lWinInfos(iWin)
            oQAnswer = lGaInfos(iWin)

            ' Finds the first window set, among the first iWindowsetCount entries, whose window
            ' collection holds this window's oWindow object. Exit For keeps that first match even
            ' when the window belongs to several sets.
            For iWs As Integer = 0 To iWindowsetCount - 1
                If lWsInfos(iWs).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iWs)
                    Exit For
                End If
            Next iWs

            '#913  Push-Out (Venting)
            bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
            ' Custom conditions are cached per window. While CFNotSet_IsCompleteUnit is still
            ' True, CustomCondition is called with this window's container and the price book, and
            ' the result is stored in CF_IsCompleteUnit. The flag is then cleared, so later rules
            ' in this method read the stored value without another call. Every CF_ field below
            ' works the same way. Because the check sits behind the model test, windows with other
            ' model answers never evaluate it.
            If bConditionsMet Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bConditionsMet = oWinInfo.CF_IsCompleteUnit
            End If
            ' Second AND term of the first alternative. Here the stored result is negated, so a
            ' French casement excludes the window, while IsCompleteUnit above is used as is.
            If bConditionsMet Then
                If oWinInfo.CFNotSet_IsFrenchCasement Then
                    oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchCasement = False
                End If
                bConditionsMet = Not oWinInfo.CF_IsFrenchCasement
            End If
            ' Next alternative of rule #913: Push Out, not a French casement, and a loose sash.
            ' Example: a Push Out window that is not a complete unit, not a French casement, but
            ' is a loose sash fails the first alternative at IsCompleteUnit and matches here.
            ' IsFrenchCasement is already cached, so repeating it costs no new CustomCondition
            ' call.
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bConditionsMet = Not oWinInfo.CF_IsFrenchCasement
                End If
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseSash
                End If
            End If
            ' Third alternative: the same model and French-casement tests, but requiring a loose
            ' frame instead of a loose sash.
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bConditionsMet = Not oWinInfo.CF_IsFrenchCasement
                End If
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseFrame
                End If
            End If
            ' The same three alternatives repeated for the EP Push Out answer. The model answer
            ' can equal only one of the two texts, so a window can match only the Push Out set or
            ' only the EP Push Out set.
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsCompleteUnit
                End If
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bConditionsMet = Not oWinInfo.CF_IsFrenchCasement
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bConditionsMet = Not oWinInfo.CF_IsFrenchCasement
                End If
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseSash
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsFrenchCasement Then
                        oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    bConditionsMet = Not oWinInfo.CF_IsFrenchCasement
                End If
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseFrame
                End If
            End If

            ' Multiplying rule: the factor returned by CustomValue ReturnNumberVenting scales
            ' whatever Push-Out (Venting) already holds. Example: a factor of 2 and a stored value
            ' of 35 give 70, and the history row records 70 with 2 as the original value.
            If bConditionsMet Then
                fResult = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(ouPriceMods, m_iPriceBookID))
                fHistoryOriginalValue = fResult
                fResult *= ouPriceMods.GetPriceModValue("Push-Out (Venting)")
                ouPriceMods.SetPriceModValue("Push-Out (Venting)", fResult)
                ' History arguments: the window index, -1 and eNone for no sub-unit, -1, the
                ' operator symbol, a number distinct for each rule, the pre-multiplication value,
                ' and False. The x matches the multiplication done here; the assigning rules pass
                ' =.
                AddPricingHistory("Push-Out (Venting)", fResult, iWin, -1, SubUnitTypes.eNone, -1, "x", 86221, fHistoryOriginalValue, False)
            End If
            '#913  Push-Out (Venting)
            bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
            ' Second #913 rule, for French casements: Push Out, French casement, loose sash,
            ' IsSUAll and IsSubUnitIncludedSash must all hold. It never fires together with the
            ' rule above for the same window. Every alternative there needs IsFrenchCasement
            ' False, this one needs it True, and the cached value does not change in between.
            If bConditionsMet Then
                If oWinInfo.CFNotSet_IsFrenchCasement Then
                    oWinInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsFrenchCasement = False
                End If
                bConditionsMet = oWinInfo.CF_IsFrenchCasement
            End If
            If bConditionsMet Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                bConditionsMet = oWinInfo.CF_IsLooseSash
            End If
            If bConditionsMet Then
                If oWinInfo.CFNotSet_IsSUAll Then
                    oWinInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSUAll = False
                End If
                bConditionsMet = oWinInfo.CF_IsSUAll
            End If
            If bConditionsMet Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                    oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bConditionsMet = oWinInfo.CF_IsSubUnitIncludedSash
            End If
            ' Fixed factor built up from zero: fResult ends at 2. A stored Push-Out (Venting) of
            ' 35 therefore becomes 70, and 2 is recorded as the original value.
            If bConditionsMet Then
                fResult = 0
                fResult += 2
                fHistoryOriginalValue = fResult
                fResult *= ouPriceMods.GetPriceModValue("Push-Out (Venting)")
                ouPriceMods.SetPriceModValue("Push-Out (Venting)", fResult)
                AddPricingHistory("Push-Out (Venting)", fResult, iWin, -1, SubUnitTypes.eNone, -1, "x", 86222, fHistoryOriginalValue, False)
            End If
            '#929  Push-Out (Stat)
            bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
            ' Rule #929 matches a complete unit under any of four model answers: Push Out, Match
            ' Push Out Profile, EP Push Out or Match EP Push Out Profile. Only IsCompleteUnit is
            ' tested, and caching limits the repeated tests to at most one CustomCondition call.
            If bConditionsMet Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bConditionsMet = oWinInfo.CF_IsCompleteUnit
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Match Push Out Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsCompleteUnit
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsCompleteUnit
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Match EP Push Out Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsCompleteUnit
                End If
            End If
            ' Assigning rule: Push-Out (Stat) is replaced, not scaled. The new value is the
            ' pricing attribute looked up with the fixed model key, the literal "0", and the
            ' window's model answer as division key, and any value the field held before is
            ' discarded.
            If bConditionsMet Then
                sMod_DivisionID = oWinInfo.QV35_Unit_ModelAnswer
                sMod_ProductLineID = String.Empty
                sMod_ModelID = "CS Pushout Add - Stat - Complete Unit 2017"
                fResult = DataAccess.LookupPricingAttr(sMod_ModelID, "0", sMod_DivisionID, sMod_ProductLineID, Me.m_iPriceBookID)
                fHistoryOriginalValue = fResult
                ouPriceMods.SetPriceModValue("Push-Out (Stat)", fResult)
                AddPricingHistory("Push-Out (Stat)", fResult, iWin, -1, SubUnitTypes.eNone, -1, "=", 86224, fHistoryOriginalValue, False)
            End If
            '#951  Push-Out (Stat)
            bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
            ' Rule #951 uses the same four model answers as #929 but requires IsLooseSash instead
            ' of IsCompleteUnit.
            If bConditionsMet Then
                If oWinInfo.CFNotSet_IsLooseSash Then
                    oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseSash = False
                End If
                bConditionsMet = oWinInfo.CF_IsLooseSash
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Match Push Out Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseSash
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseSash
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Match EP Push Out Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseSash
                End If
            End If
            ' Unlike #929 and #952, this lookup uses the window hardware answer as its division
            ' key rather than the model answer, so the looked-up amount depends on the hardware
            ' choice.
            If bConditionsMet Then
                sMod_DivisionID = oWinInfo.QV110_HardwareAccessories_WindowHardwareAnswer
                sMod_ProductLineID = String.Empty
                sMod_ModelID = "CS Pushout Add - Venting - Sash Only 2017"
                fResult = DataAccess.LookupPricingAttr(sMod_ModelID, "0", sMod_DivisionID, sMod_ProductLineID, Me.m_iPriceBookID)
                fHistoryOriginalValue = fResult
                ouPriceMods.SetPriceModValue("Push-Out (Stat)", fResult)
                AddPricingHistory("Push-Out (Stat)", fResult, iWin, -1, SubUnitTypes.eNone, -1, "=", 86225, fHistoryOriginalValue, False)
            End If
            '#952  Push-Out (Stat)
            bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
            ' Rule #952 uses the same four model answers again, now requiring IsLooseFrame.
            If bConditionsMet Then
                If oWinInfo.CFNotSet_IsLooseFrame Then
                    oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrame = False
                End If
                bConditionsMet = oWinInfo.CF_IsLooseFrame
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Match Push Out Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseFrame
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseFrame
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Match EP Push Out Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseFrame
                End If
            End If
            ' Frame-only lookup, keyed by the model answer. Rules #929, #951 and #952 all assign
            ' Push-Out (Stat), so a window matching several of them keeps the value of the last
            ' one run, and this rule wins over the two before it.
            If bConditionsMet Then
                sMod_DivisionID = oWinInfo.QV35_Unit_ModelAnswer
                sMod_ProductLineID = String.Empty
                sMod_ModelID = "CS Pushout Add - Stat - Frame Only 2017"
                fResult = DataAccess.LookupPricingAttr(sMod_ModelID, "0", sMod_DivisionID, sMod_ProductLineID, Me.m_iPriceBookID)
                fHistoryOriginalValue = fResult
                ouPriceMods.SetPriceModValue("Push-Out (Stat)", fResult)
                AddPricingHistory("Push-Out (Stat)", fResult, iWin, -1, SubUnitTypes.eNone, -1, "=", 86226, fHistoryOriginalValue, False)
            End If
            '#978  Push-Out (Stat)
            bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
            ' Rule #978 has six alternatives: Push Out or EP Push Out, each combined with a
            ' complete unit, a loose sash or a loose frame. The Match ... Profile answers are not
            ' among them, so windows with those answers keep the looked-up Stat value unscaled.
            If bConditionsMet Then
                If oWinInfo.CFNotSet_IsCompleteUnit Then
                    oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCompleteUnit = False
                End If
                bConditionsMet = oWinInfo.CF_IsCompleteUnit
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseSash
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseFrame
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsCompleteUnit Then
                        oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsCompleteUnit
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseSash Then
                        oWinInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseSash = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseSash
                End If
            End If
            If Not bConditionsMet Then
                bConditionsMet = (oWinInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                If bConditionsMet Then
                    If oWinInfo.CFNotSet_IsLooseFrame Then
                        oWinInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(ouPriceMods, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsLooseFrame = False
                    End If
                    bConditionsMet = oWinInfo.CF_IsLooseFrame
                End If
            End If
            ' This rule must run after #929, #951 and #952, because it multiplies the amount they
            ' stored. Example: a lookup stored 50 and ReturnNumberStat returns 3, so Push-Out
            ' (Stat) becomes 150 and the history keeps 3 as the original. If no assigning rule
            ' fired, the factor multiplies whatever the container held before this method ran.
            If bConditionsMet Then
                fResult = CustomValue("ReturnNumberStat", New CustomPricingValueParam(ouPriceMods, m_iPriceBookID))
                fHistoryOriginalValue = fResult
                fResult *= ouPriceMods.GetPriceModValue("Push-Out (Stat)")
                ouPriceMods.SetPriceModValue("Push-Out (Stat)", fResult)
                AddPricingHistory("Push-Out (Stat)", fResult, iWin, -1, SubUnitTypes.eNone, -1, "x", 86227, fHistoryOriginalValue, False)
            End If
            ' Glass sub-units come from the window container's eGlass list, and the loop bound is
            ' that list's Count. lGlassInfos(iWin) must therefore have at least as many entries,
            ' and an empty list skips the energy-performance rule for this window.
            For iGlass As Integer = 0 To ouPriceMods.lSubUnits(SubUnitTypes.eGlass).Count - 1
                ' The container and the glass info are paired through the same index iGlass.
                oPriceMod = ouPriceMods.lSubUnits(SubUnitTypes.eGlass)(iGlass)
                oQSubUnitAnswer = lGlassInfos(iWin)(iGlass)
                '#1604 'Energy Performance'
                bConditionsMet = (oQSubUnitAnswer.QV80_Unit_ModelAnswer = "EP Crank Out" AndAlso IsVisible(oQSubUnitAnswer.Q80_Unit_Model))
                ' Rule #1604 on each glass: the glass's model answer must be EP Crank Out, and the
                ' glass must not be a component part kit, loose glass, loose grille, loose screen
                ' or spring screen conversion kit. These conditions are cached on the glass info
                ' and evaluated against the glass container oPriceMod, not the window container.
                If bConditionsMet Then
                    If oQSubUnitAnswer.CFNotSet_IsComponentPartKit Then
                        oQSubUnitAnswer.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oQSubUnitAnswer.CFNotSet_IsComponentPartKit = False
                    End If
                    bConditionsMet = Not oQSubUnitAnswer.CF_IsComponentPartKit
                End If
                If bConditionsMet Then
                    If oQSubUnitAnswer.CFNotSet_IsLooseGlass Then
                        oQSubUnitAnswer.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oQSubUnitAnswer.CFNotSet_IsLooseGlass = False
                    End If
                    bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseGlass
                End If
                If bConditionsMet Then
                    If oQSubUnitAnswer.CFNotSet_IsLooseGrille Then
                        oQSubUnitAnswer.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oQSubUnitAnswer.CFNotSet_IsLooseGrille = False
                    End If
                    bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseGrille
                End If
                If bConditionsMet Then
                    If oQSubUnitAnswer.CFNotSet_IsLooseScreen Then
                        oQSubUnitAnswer.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oQSubUnitAnswer.CFNotSet_IsLooseScreen = False
                    End If
                    bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseScreen
                End If
                If bConditionsMet Then
                    If oQSubUnitAnswer.CFNotSet_IsSpringScreenConversionKit Then
                        oQSubUnitAnswer.CF_IsSpringScreenConversionKit = CustomCondition("IsSpringScreenConversionKit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oQSubUnitAnswer.CFNotSet_IsSpringScreenConversionKit = False
                    End If
                    bConditionsMet = Not oQSubUnitAnswer.CF_IsSpringScreenConversionKit
                End If
                ' The two Match ... Profile alternatives add a second question: the frame type
                ' answer must be Sash Set and visible. AndAlso stops at the first failing test, so
                ' IsVisible is not called when an answer text differs.
                If Not bConditionsMet Then
                    bConditionsMet = (oQSubUnitAnswer.QV80_Unit_ModelAnswer = "Match EP Crank Out Profile" AndAlso IsVisible(oQSubUnitAnswer.Q80_Unit_Model))
                    bConditionsMet = bConditionsMet AndAlso oQSubUnitAnswer.QV185_Unit_FrameTypeAnswer = "Sash Set" AndAlso IsVisible(oQSubUnitAnswer.Q185_Unit_FrameType)
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsComponentPartKit Then
                            oQSubUnitAnswer.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsComponentPartKit = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsComponentPartKit
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsLooseGlass Then
                            oQSubUnitAnswer.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsLooseGlass = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseGlass
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsLooseGrille Then
                            oQSubUnitAnswer.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsLooseGrille = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseGrille
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsLooseScreen Then
                            oQSubUnitAnswer.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsLooseScreen = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseScreen
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsSpringScreenConversionKit Then
                            oQSubUnitAnswer.CF_IsSpringScreenConversionKit = CustomCondition("IsSpringScreenConversionKit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsSpringScreenConversionKit = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsSpringScreenConversionKit
                    End If
                End If
                ' EP Push Out alternative: the same five exclusions as EP Crank Out, with no frame
                ' type test.
                If Not bConditionsMet Then
                    bConditionsMet = (oQSubUnitAnswer.QV80_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(oQSubUnitAnswer.Q80_Unit_Model))
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsComponentPartKit Then
                            oQSubUnitAnswer.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsComponentPartKit = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsComponentPartKit
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsLooseGlass Then
                            oQSubUnitAnswer.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsLooseGlass = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseGlass
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsLooseGrille Then
                            oQSubUnitAnswer.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsLooseGrille = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseGrille
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsLooseScreen Then
                            oQSubUnitAnswer.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsLooseScreen = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseScreen
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsSpringScreenConversionKit Then
                            oQSubUnitAnswer.CF_IsSpringScreenConversionKit = CustomCondition("IsSpringScreenConversionKit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsSpringScreenConversionKit = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsSpringScreenConversionKit
                    End If
                End If
                ' Last alternative: Match EP Push Out Profile with a Sash Set frame type, followed
                ' by the five exclusions. Each exclusion is cached after its first evaluation, so
                ' repeating it across alternatives costs at most one CustomCondition call per
                ' glass.
                If Not bConditionsMet Then
                    bConditionsMet = (oQSubUnitAnswer.QV80_Unit_ModelAnswer = "Match EP Push Out Profile" AndAlso IsVisible(oQSubUnitAnswer.Q80_Unit_Model))
                    bConditionsMet = bConditionsMet AndAlso oQSubUnitAnswer.QV185_Unit_FrameTypeAnswer = "Sash Set" AndAlso IsVisible(oQSubUnitAnswer.Q185_Unit_FrameType)
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsComponentPartKit Then
                            oQSubUnitAnswer.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsComponentPartKit = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsComponentPartKit
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsLooseGlass Then
                            oQSubUnitAnswer.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsLooseGlass = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseGlass
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsLooseGrille Then
                            oQSubUnitAnswer.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsLooseGrille = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseGrille
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsLooseScreen Then
                            oQSubUnitAnswer.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsLooseScreen = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsLooseScreen
                    End If
                    If bConditionsMet Then
                        If oQSubUnitAnswer.CFNotSet_IsSpringScreenConversionKit Then
                            oQSubUnitAnswer.CF_IsSpringScreenConversionKit = CustomCondition("IsSpringScreenConversionKit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                            oQSubUnitAnswer.CFNotSet_IsSpringScreenConversionKit = False
                        End If
                        bConditionsMet = Not oQSubUnitAnswer.CF_IsSpringScreenConversionKit
                    End If
                End If
                ' Assigning rule on the glass container: Energy Performance is set to the
                ' CustomValue result. The history row passes the glass index and eGlass, where the
                ' window rules pass -1 and eNone.
                If bConditionsMet Then
                    fResult = CustomValue("ReturnEnergyPerformanceAdd", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                    fHistoryOriginalValue = fResult
                    oPriceMod.SetPriceModValue("Energy Performance", fResult)
                    AddPricingHistory("Energy Performance", fResult, iWin, iGlass, SubUnitTypes.eGlass, -1, "=", 86228, fHistoryOriginalValue, False)
                End If
            Next iGlass
        Next iWin


        Return
    End Sub

End Class
