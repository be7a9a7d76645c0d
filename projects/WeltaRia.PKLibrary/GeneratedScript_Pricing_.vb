' Applies one block of price-modifier rules to a wrapping: wrap-level rules write to
' m_CommonPriceMods, per-window rules write to m_lUnitPriceMods(k), and per-glass or per-slab
' rules write to each unit's sub-unit containers. Each rule tests question answers, their
' visibility and named custom conditions, then takes a value from CustomValue or
' DataAccess.LookupPricingAttr, stores it with SetPriceModValue and records it with
' AddPricingHistory. Custom condition results are cached on the info objects through CF_ and
' CFNotSet_ field pairs, so a condition is computed on first use and reused by later rules. Rules
' run in a fixed order, alternating wrap-level steps with passes over the windows. Some rules read
' mods written earlier in the same pass (Part Price, Hardware Color), and some hand work to the
' GeneratePriceMods_PB7_R methods.
Option Strict Off
Option Explicit On

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    ''' <summary>
    ''' The inputs are parallel by window index: entry k of lWinInfos, lGaInfos, m_lUnitPriceMods,
    ''' lGlassInfos and lSlabInfos must describe the same window. iWindowCount bounds every
    ''' per-window loop and iWindowsetCount bounds the window-set search, so each array needs at
    ''' least that many entries or indexing throws.
    ''' </summary>
    <JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB7_S151(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)

        ' These scratch variables are shared by every rule. Each rule assigns bResult, dValue and
        ' dReportPrice afresh before reading them, so a result passes from one rule to another
        ' only through the price mod containers or the cached CF_ fields.
        Dim sLookup As String
        Dim sLookupCode As String
        Dim sPricingAction As String
        ' dValue and dReportPrice are Single, so every price passes through single precision
        ' before it is stored. dReportPrice keeps the value as fetched, while dValue may
        ' afterwards be combined with a mod already in the container.
        Dim dValue As Single
        Dim dReportPrice As Single
        ' oAddToPm holds the container of the glass or slab sub-unit being priced; oUnitPm holds
        ' the container of window k.
        Dim oAddToPm As PriceModContainer
        Dim bResult As Boolean
        Dim oUnitPm As PriceModContainer


        ' oWin, oGa and oWs start on the first entries, so lWinInfos, lGaInfos and lWsInfos must
        ' each hold at least one element or the method throws before any rule runs. The wrap-level
        ' rules read these first-entry objects.
        Dim oWs As WindowSetInfo_PB7 = Nothing
        Dim oWin As WindowInfo_PB7 = lWinInfos(0)
        Dim oGa As GrilleAppInfo_PB7 = lGaInfos(0)
        oWs = lWsInfos(0)
        ' oGlass and oSlab are assigned only inside the sub-unit loops, from lGlassInfos(k)(g) and
        ' lSlabInfos(k)(d).
        Dim oGlass As GlassInfo_PB7 = Nothing
        Dim oSlab As SlabInfo_PB7 = Nothing



        'BEGIN OCS: FormulaVariableString
        If wrapProps.CFNotSet_IsComponentParts Then
            ' While a CFNotSet_ flag is still True, the condition has not been computed for this
            ' object. CustomCondition is then called once, its result stored in the matching CF_
            ' field and the flag cleared, so every later check of the same condition in this
            ' method reads the stored value instead of calling again.
            wrapProps.CF_IsComponentParts = CustomCondition("IsComponentParts", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
            wrapProps.CFNotSet_IsComponentParts = False
        End If
        ' The wrap-level installation charge needs all three conditions: not component parts, not
        ' loose glass, and vinyl. Each step runs only if the previous one passed, so a wrap that
        ' fails early never has the later conditions computed.
        bResult = Not wrapProps.CF_IsComponentParts
        If bResult Then
            If wrapProps.CFNotSet_IsLooseGlass Then
                wrapProps.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsLooseGlass = False
            End If
            bResult = Not wrapProps.CF_IsLooseGlass
        End If
        If bResult Then
            If wrapProps.CFNotSet_IsVinyl Then
                wrapProps.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsVinyl = False
            End If
            bResult = wrapProps.CF_IsVinyl
        End If
        If bResult Then
            'BEGIN OCS: ValueItem
            dValue = CustomValue("ReturnPrepForInstallationPrice", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            'set the report price
            dReportPrice = dValue

            'BEGIN OCS: PriceModItem
            m_CommonPriceMods.SetPriceModValue("Prep For Installation", dValue)
            ' Each rule records its result right after storing it. Wrap-level rules pass -1 where
            ' the unit index goes, unit rules pass k, and sub-unit rules pass k, the sub-unit
            ' index and its SubUnitTypes value. The number before dReportPrice differs from rule
            ' to rule, and the operator string shows how dValue was formed.
            AddPricingHistory("Prep For Installation", dValue, -1, -1, -1, -1, "=", 85386, dReportPrice, False)

        End If



        ' First per-window pass. oUnitPm, oWin and oGa are taken at the same index k, so
        ' m_lUnitPriceMods must be in the same order as lWinInfos and lGaInfos. With iWindowCount
        ' zero the body never runs and only wrap-level rules apply.
        For k = 0 To iWindowCount - 1
            oUnitPm = m_lUnitPriceMods(k)
            oWin = lWinInfos(k)
            oGa = lGaInfos(k)

            ' Picks the first window set whose Windows collection contains this window. If none
            ' does, oWs keeps the set chosen for the previous window, or lWsInfos(0) for the first
            ' window. The same search is repeated at the top of every per-window pass.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWs = lWsInfos(j)
                    Exit For
                End If
            Next

            'BEGIN OCS: FormulaVariableString
            If oWin.CFNotSet_IsInteriorBifoldDoor Then
                oWin.CF_IsInteriorBifoldDoor = CustomCondition("IsInteriorBifoldDoor", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                oWin.CFNotSet_IsInteriorBifoldDoor = False
            End If
            bResult = oWin.CF_IsInteriorBifoldDoor
            ' Interior bifold doors get a frame set-up charge. SetPriceModValue stores the value
            ' as given; rules that accumulate read the old value first, as the Hardware Color rule
            ' further down does.
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnSetUpFramePrice", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Set Up Frame", dValue)
                AddPricingHistory("Set Up Frame", dValue, k, -1, -1, -1, "=", 85387, dReportPrice, False)

            End If


            'BEGIN OCS: FormulaVariableString
            bResult = (oWin.QV264_Unit_FrameAssemblyAnswer = "Frame Knocked Down") AndAlso IsVisible(oWin.Q264_Unit_FrameAssembly)
            If bResult Then
                If oWin.CFNotSet_IsFoldingWindow Then
                    oWin.CF_IsFoldingWindow = CustomCondition("IsFoldingWindow", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsFoldingWindow = False
                End If
                bResult = oWin.CF_IsFoldingWindow
            End If
            If bResult Then

                'BEGIN OCS: LookupItem
                sLookup = oWin.QV16_Unit_PricingLookupAnswer
                sLookupCode = String.Empty
                sPricingAction = "Folding Window Frame KD 2017"
                ' The window's pricing-lookup answer selects the entry in the lookup named by
                ' sPricingAction. sLookupCode is passed empty and the second argument is fixed at
                ' "0", and the returned value is used unchanged as the Frame KD mod.
                dValue = DataAccess.LookupPricingAttr(sPricingAction, "0", sLookup, sLookupCode, m_iPriceBookID)
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Frame KD", dValue)
                AddPricingHistory("Frame KD", dValue, k, -1, -1, -1, "=", 85388, dReportPrice, False)

            End If

            'BEGIN OCS: FormulaVariableString
            bResult = (oWin.DV78_BottomBevelAnswer <> "Standard Bevel") AndAlso IsVisible(oWin.D78_BottomBevel)
            ' Bottom bevel is charged when the bevel answer is visible and is not "Standard
            ' Bevel", and the unit is either a sash kit or a loose jambliner. The fallback branch
            ' repeats the answer check so either condition is enough. For example, a visible
            ' non-standard bevel with IsSashKit False and IsLooseJambliner True still passes.
            If bResult Then
                If oWin.CFNotSet_IsSashKit Then
                    oWin.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsSashKit = False
                End If
                bResult = oWin.CF_IsSashKit
            End If
            If Not bResult Then
                bResult = (oWin.DV78_BottomBevelAnswer <> "Standard Bevel") AndAlso IsVisible(oWin.D78_BottomBevel)
                If bResult Then
                    If oWin.CFNotSet_IsLooseJambliner Then
                        oWin.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                        oWin.CFNotSet_IsLooseJambliner = False
                    End If
                    bResult = oWin.CF_IsLooseJambliner
                End If
            End If
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnBottomBevelPrice", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Bottom Bevel", dValue)
                AddPricingHistory("Bottom Bevel", dValue, k, -1, -1, -1, "=", 85389, dReportPrice, False)

            End If

        Next

        ' The wrap-level rules that follow read window 0's answers, so oWin, oGa and oWs are reset
        ' to the first entries after the loop left them on the last window.
        oWin = lWinInfos(0)
        oGa = lGaInfos(0)
        oWs = lWsInfos(0)
        'BEGIN OCS: FormulaVariableString
        bResult = (wrapProps.QV266_Miscellaneous_ScooterAnswer = "Yes") AndAlso IsVisible(wrapProps.Q266_Miscellaneous_Scooter)
        ' The scooter charge uses the wrap's own answer and visibility, but looks up its price by
        ' window 0's pricing-lookup answer. The result goes to the common mods with -1 as the unit
        ' index.
        If bResult Then
            'BEGIN OCS: LookupItem
            sLookup = oWin.QV16_Unit_PricingLookupAnswer
            sLookupCode = String.Empty
            sPricingAction = "VistaLuxe 30 x 30 Display Scooter 2017"
            dValue = DataAccess.LookupPricingAttr(sPricingAction, "0", sLookup, sLookupCode, m_iPriceBookID)
            'set the report price
            dReportPrice = dValue

            'BEGIN OCS: PriceModItem
            m_CommonPriceMods.SetPriceModValue("Scooter", dValue)
            AddPricingHistory("Scooter", dValue, -1, -1, -1, -1, "=", 85390, dReportPrice, False)

        End If

        ' Second per-window pass. It repeats the window-set search and adds only the unit notes
        ' charge. The charge goes to each unit whose visible notes answer is "Yes".
        For k = 0 To iWindowCount - 1
            oUnitPm = m_lUnitPriceMods(k)
            oWin = lWinInfos(k)
            oGa = lGaInfos(k)

            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWs = lWsInfos(j)
                    Exit For
                End If
            Next

            'BEGIN OCS: FormulaVariableString
            bResult = (oWin.QV267_Unit_AdditionalUnitNotesAnswer = "Yes") AndAlso IsVisible(oWin.Q267_Unit_AdditionalUnitNotes)
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnUnitNotesAddon", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Unit Notes", dValue)
                AddPricingHistory("Unit Notes", dValue, k, -1, -1, -1, "=", 85391, dReportPrice, False)

            End If

        Next

        oWin = lWinInfos(0)
        oGa = lGaInfos(0)
        oWs = lWsInfos(0)
        'BEGIN OCS: FormulaVariableString
        bResult = (oWin.QV268_InternalUse_OrderChangeAnswer = "Yes")
        ' The order-change charge on the common mods depends on window 0's answer alone. The next
        ' loop checks the same question on every window and charges each unit's own container
        ' separately, so one "Yes" on window 0 can produce both a common charge and a unit charge.
        If bResult Then
            'BEGIN OCS: ValueItem
            dValue = CustomValue("ReturnOrderChangeCharge", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            'set the report price
            dReportPrice = dValue

            'BEGIN OCS: PriceModItem
            m_CommonPriceMods.SetPriceModValue("Order Change Administrative Charge", dValue)
            AddPricingHistory("Order Change Administrative Charge", dValue, -1, -1, -1, -1, "=", 85392, dReportPrice, False)

        End If

        For k = 0 To iWindowCount - 1
            oUnitPm = m_lUnitPriceMods(k)
            oWin = lWinInfos(k)
            oGa = lGaInfos(k)

            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWs = lWsInfos(j)
                    Exit For
                End If
            Next

            'BEGIN OCS: FormulaVariableString
            bResult = (oWin.QV268_InternalUse_OrderChangeAnswer = "Yes")
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnMilenixOrderChangeCosts", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Total Parts Ordered - Charges", dValue)
                AddPricingHistory("Total Parts Ordered - Charges", dValue, k, -1, -1, -1, "=", 85393, dReportPrice, False)

            End If

        Next

        oWin = lWinInfos(0)
        oGa = lGaInfos(0)
        oWs = lWsInfos(0)
        'BEGIN OCS: FormulaVariableString
        bResult = (wrapProps.QV269_Miscellaneous_AdditionalMullGroupNotesAnswer = "Yes") AndAlso IsVisible(wrapProps.Q269_Miscellaneous_AdditionalMullGroupNotes)
        If bResult Then
            'BEGIN OCS: ValueItem
            dValue = CustomValue("ReturnMullGroupNotesAddon", New CustomPricingValueParam(m_CommonPriceMods, m_iPriceBookID))
            'set the report price
            dReportPrice = dValue

            'BEGIN OCS: PriceModItem
            m_CommonPriceMods.SetPriceModValue("Mull Group Notes", dValue)
            AddPricingHistory("Mull Group Notes", dValue, -1, -1, -1, -1, "=", 85394, dReportPrice, False)

        End If

        ' Main per-window pass. Within one iteration the rules run in order, and some depend on
        ' that order: Part Price is set before the quantity rule multiplies it, and Hardware Color
        ' is added to whatever that mod already holds.
        For k = 0 To iWindowCount - 1
            oUnitPm = m_lUnitPriceMods(k)
            oWin = lWinInfos(k)
            oGa = lGaInfos(k)

            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWs = lWsInfos(j)
                    Exit For
                End If
            Next

            'BEGIN OCS: FormulaVariableString
            bResult = (oWin.QV270_SpeciesFinishColor_WoodTreatmentAnswer = "No")
            ' Only an answer of exactly "No" triggers the no-treatment addon; any other answer,
            ' including an empty one, skips it.
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnNoWoodTreatmentListPrice", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("No Wood Treatment Addon", dValue)
                AddPricingHistory("No Wood Treatment Addon", dValue, k, -1, -1, -1, "=", 84976, dReportPrice, False)

            End If

            'BEGIN OCS: FormulaVariableString
            bResult = (oWin.QV271_SpeciesFinishColor_FSCUnitAnswer = "Yes")
            ' FSC pricing applies for any of three exact answers. Each later comparison runs only
            ' when the earlier ones failed, and any other spelling of the answer does not match.
            If Not bResult Then
                bResult = (oWin.QV271_SpeciesFinishColor_FSCUnitAnswer = "FSC 100%")
            End If
            If Not bResult Then
                bResult = (oWin.QV271_SpeciesFinishColor_FSCUnitAnswer = "FSC MIX CREDIT")
            End If
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnFSCListPrice", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("FSC", dValue)
                AddPricingHistory("FSC", dValue, k, -1, -1, -1, "=", 84977, dReportPrice, False)

            End If


            ' Loops over the glass sub-units of window k. The count comes from the unit's
            ' container, and lGlassInfos(k)(g) must line up with
            ' lSubUnits(SubUnitTypes.Glass).Item(g), so each window's glass array needs at least
            ' that many entries. Conditions here are cached on each glass object, separately from
            ' the window's cached values.
            For g = 0 To oUnitPm.lSubUnits(SubUnitTypes.Glass).Count - 1
                oAddToPm = oUnitPm.lSubUnits(SubUnitTypes.Glass).Item(g)
                oGlass = lGlassInfos(k)(g)

                'BEGIN OCS: FormulaVariableString
                bResult = (oGlass.QV82_Glass_GlazingBeadAnswer = "Included") AndAlso IsVisible(oGlass.Q82_Glass_GlazingBead)
                ' Glazing bead is charged when the bead answer is visible and "Included" and the
                ' glass is vinyl together with either loose glass or a loose frame. IsVinyl is
                ' cached on first use, so the second branch rereads it. If the first branch failed
                ' because IsVinyl was False, the second branch fails too.
                If bResult Then
                    If oGlass.CFNotSet_IsLooseGlass Then
                        oGlass.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                        oGlass.CFNotSet_IsLooseGlass = False
                    End If
                    bResult = oGlass.CF_IsLooseGlass
                End If
                If bResult Then
                    If oGlass.CFNotSet_IsVinyl Then
                        oGlass.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                        oGlass.CFNotSet_IsVinyl = False
                    End If
                    bResult = oGlass.CF_IsVinyl
                End If
                If Not bResult Then
                    bResult = (oGlass.QV82_Glass_GlazingBeadAnswer = "Included") AndAlso IsVisible(oGlass.Q82_Glass_GlazingBead)
                    If bResult Then
                        If oGlass.CFNotSet_IsLooseFrame Then
                            oGlass.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                            oGlass.CFNotSet_IsLooseFrame = False
                        End If
                        bResult = oGlass.CF_IsLooseFrame
                    End If
                    If bResult Then
                        If oGlass.CFNotSet_IsVinyl Then
                            oGlass.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                            oGlass.CFNotSet_IsVinyl = False
                        End If
                        bResult = oGlass.CF_IsVinyl
                    End If
                End If
                If bResult Then
                    'BEGIN OCS: ValueItem
                    dValue = CustomValue("ReturnGlazingBeadPrice", New CustomPricingValueParam(oAddToPm, m_iPriceBookID))
                    'set the report price
                    dReportPrice = dValue

                    'BEGIN OCS: PriceModItem
                    oAddToPm.SetPriceModValue("Glazing Bead", dValue)
                    AddPricingHistory("Glazing Bead", dValue, k, g, SubUnitTypes.Glass, -1, "=", 84978, dReportPrice, False)

                End If

            Next

            'BEGIN OCS: FormulaVariableString
            If oWin.CFNotSet_IsLooseJambliner Then
                oWin.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                oWin.CFNotSet_IsLooseJambliner = False
            End If
            ' Units that are loose jamblinerss or loose head/sill tracks take their Base Price
            ' from ReturnJamblinerOnlyPrice, stored with "=" rather than combined with any earlier
            ' Base Price. IsLooseHeadSillTrack is computed only when IsLooseJambliner is False.
            bResult = oWin.CF_IsLooseJambliner
            If Not bResult Then
                If oWin.CFNotSet_IsLooseHeadSillTrack Then
                    oWin.CF_IsLooseHeadSillTrack = CustomCondition("IsLooseHeadSillTrack", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseHeadSillTrack = False
                End If
                bResult = oWin.CF_IsLooseHeadSillTrack
            End If
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnJamblinerOnlyPrice", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Base Price", dValue)
                AddPricingHistory("Base Price", dValue, k, -1, -1, -1, "=", 84979, dReportPrice, False)

            End If

            'BEGIN OCS: FormulaVariableString
            bResult = (oWin.DV272_ExtendJamblinerAnswer <> "No") AndAlso IsVisible(oWin.D272_ExtendJambliner)
            ' Extended jambliner needs a visible answer other than "No" and either a loose
            ' jambliner or a sash kit. Both conditions may already be cached from the bottom bevel
            ' and base price rules, so often no new CustomCondition call happens here.
            If bResult Then
                If oWin.CFNotSet_IsLooseJambliner Then
                    oWin.CF_IsLooseJambliner = CustomCondition("IsLooseJambliner", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsLooseJambliner = False
                End If
                bResult = oWin.CF_IsLooseJambliner
            End If
            If Not bResult Then
                bResult = (oWin.DV272_ExtendJamblinerAnswer <> "No") AndAlso IsVisible(oWin.D272_ExtendJambliner)
                If bResult Then
                    If oWin.CFNotSet_IsSashKit Then
                        oWin.CF_IsSashKit = CustomCondition("IsSashKit", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                        oWin.CFNotSet_IsSashKit = False
                    End If
                    bResult = oWin.CF_IsSashKit
                End If
            End If
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnExtendedJamblinerPrice", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Extended Jambliner", dValue)
                AddPricingHistory("Extended Jambliner", dValue, k, -1, -1, -1, "=", 84980, dReportPrice, False)

            End If


            ' bResult is set to True before its test, so every glass sub-unit of every window
            ' receives this mod from CustomValue, with no answer or condition checked.
            For g = 0 To oUnitPm.lSubUnits(SubUnitTypes.Glass).Count - 1
                oAddToPm = oUnitPm.lSubUnits(SubUnitTypes.Glass).Item(g)
                oGlass = lGlassInfos(k)(g)

                'BEGIN OCS: FormulaVariableString
                bResult = True
                If bResult Then
                    'BEGIN OCS: ValueItem
                    dValue = CustomValue("TestingOnlyAlex", New CustomPricingValueParam(oAddToPm, m_iPriceBookID))
                    'set the report price
                    dReportPrice = dValue

                    'BEGIN OCS: PriceModItem
                    oAddToPm.SetPriceModValue("Testing Only - Alex", dValue)
                    AddPricingHistory("Testing Only - Alex", dValue, k, g, SubUnitTypes.Glass, -1, "=", 84981, dReportPrice, False)

                End If

            Next


            ' Loops over the slab sub-units of window k, indexed through lSlabInfos(k)(d) in the
            ' same way as the glass loop. Each slab caches its own condition results.
            For d = 0 To oUnitPm.lSubUnits(SubUnitTypes.Slab).Count - 1
                oAddToPm = oUnitPm.lSubUnits(SubUnitTypes.Slab).Item(d)
                oSlab = lSlabInfos(k)(d)

                'BEGIN OCS: FormulaVariableString
                bResult = Not (oSlab.QV34_Unit_PricingLookupAnswer = "Yes")
                ' The slab charge needs all five steps in order: the slab's lookup answer is not
                ' "Yes", not vinyl, exterior door, custom stile-and-rail door, and the last custom
                ' condition. A failure at any step skips every later CustomCondition call for that
                ' slab.
                If bResult Then
                    If oSlab.CFNotSet_IsVinyl Then
                        oSlab.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                        oSlab.CFNotSet_IsVinyl = False
                    End If
                    bResult = Not oSlab.CF_IsVinyl
                End If
                If bResult Then
                    If oSlab.CFNotSet_IsExteriorDoor Then
                        oSlab.CF_IsExteriorDoor = CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                        oSlab.CFNotSet_IsExteriorDoor = False
                    End If
                    bResult = oSlab.CF_IsExteriorDoor
                End If
                If bResult Then
                    If oSlab.CFNotSet_IsCustomStileRailDoor Then
                        oSlab.CF_IsCustomStileRailDoor = CustomCondition("IsCustomStileRailDoor", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                        oSlab.CFNotSet_IsCustomStileRailDoor = False
                    End If
                    bResult = oSlab.CF_IsCustomStileRailDoor
                End If
                If bResult Then
                    If oSlab.CFNotSet_IsRobbi Then
                        oSlab.CF_IsRobbi = CustomCondition("IsTerri", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                        oSlab.CFNotSet_IsRobbi = False
                    End If
                    bResult = oSlab.CF_IsRobbi
                End If
                If bResult Then
                    'BEGIN OCS: ValueItem
                    dValue = CustomValue("ReturnCustomStileRailDoorPrice", New CustomPricingValueParam(oAddToPm, m_iPriceBookID))
                    'set the report price
                    dReportPrice = dValue

                    'BEGIN OCS: PriceModItem
                    oAddToPm.SetPriceModValue("Testing Only - Terri", dValue)
                    AddPricingHistory("Testing Only - Terri", dValue, k, d, SubUnitTypes.Slab, -1, "=", 84982, dReportPrice, False)

                End If

            Next

            'BEGIN OCS: FormulaVariableString
            If oWin.CFNotSet_IsOtherMilenixItem Then
                oWin.CF_IsOtherMilenixItem = CustomCondition("IsOtherMilenixItem", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                oWin.CFNotSet_IsOtherMilenixItem = False
            End If
            ' Item Price applies when either of the two conditions holds. The second condition,
            ' IsOtherShape, is computed only when the first is False.
            bResult = oWin.CF_IsOtherMilenixItem
            If Not bResult Then
                If oWin.CFNotSet_IsOtherShape Then
                    oWin.CF_IsOtherShape = CustomCondition("IsOtherShape", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsOtherShape = False
                End If
                bResult = oWin.CF_IsOtherShape
            End If
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnItemPrice", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Item Price", dValue)
                AddPricingHistory("Item Price", dValue, k, -1, -1, -1, "=", 85395, dReportPrice, False)

            End If

            'BEGIN OCS: FormulaVariableString
            If oWin.CFNotSet_IsCustomUnit Then
                oWin.CF_IsCustomUnit = CustomCondition("IsCustomUnit", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                oWin.CFNotSet_IsCustomUnit = False
            End If
            ' The custom unit price is set whenever the cached IsCustomUnit condition holds. No
            ' answer or visibility is checked.
            bResult = oWin.CF_IsCustomUnit
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnCustomUnitPrice", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Custom Unit", dValue)
                AddPricingHistory("Custom Unit", dValue, k, -1, -1, -1, "=", 85396, dReportPrice, False)

            End If

            'BEGIN OCS: FormulaVariableString
            If oWin.CFNotSet_IsOtherMilenixPart Then
                oWin.CF_IsOtherMilenixPart = CustomCondition("IsOtherMilenixPart", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                oWin.CFNotSet_IsOtherMilenixPart = False
            End If
            ' Part Price is set here before the quantity rule below reads it. If neither condition
            ' holds, the quantity rule multiplies whatever Part Price the container already holds.
            bResult = oWin.CF_IsOtherMilenixPart
            If Not bResult Then
                If oWin.CFNotSet_IsSpecialOrderItem Then
                    oWin.CF_IsSpecialOrderItem = CustomCondition("IsSpecialOrderItem", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsSpecialOrderItem = False
                End If
                bResult = oWin.CF_IsSpecialOrderItem
            End If
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnPartPrice", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Part Price", dValue)
                AddPricingHistory("Part Price", dValue, k, -1, -1, -1, "=", 85397, dReportPrice, False)

            End If

            'BEGIN OCS: FormulaVariableString
            bResult = (oWin.iSeriesID <> 40) AndAlso (oWin.QV274_Part_QuantityFloatValue > 1) AndAlso IsVisible(oWin.Q274_Part_QuantityFreeNumeric)
            ' Two alternatives split on whether iSeriesID equals 40. Both need a visible quantity
            ' above 1 and the IsOtherMilenixPart condition, usually cached by the Part Price rule.
            ' The non-40 branch also needs IsStandAloneComponentParts to be False, and the
            ' series-40 branch needs MultiplyManualPriceByQuantity instead. A quantity of exactly
            ' 1 never qualifies.
            If bResult Then
                If oWin.CFNotSet_IsOtherMilenixPart Then
                    oWin.CF_IsOtherMilenixPart = CustomCondition("IsOtherMilenixPart", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsOtherMilenixPart = False
                End If
                bResult = oWin.CF_IsOtherMilenixPart
            End If
            If bResult Then
                If oWin.CFNotSet_IsStandAloneComponentParts Then
                    oWin.CF_IsStandAloneComponentParts = CustomCondition("IsStandAloneComponentParts", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsStandAloneComponentParts = False
                End If
                bResult = Not oWin.CF_IsStandAloneComponentParts
            End If
            If Not bResult Then
                bResult = (oWin.iSeriesID = 40) AndAlso (oWin.QV274_Part_QuantityFloatValue > 1) AndAlso IsVisible(oWin.Q274_Part_QuantityFreeNumeric)
                If bResult Then
                    If oWin.CFNotSet_IsOtherMilenixPart Then
                        oWin.CF_IsOtherMilenixPart = CustomCondition("IsOtherMilenixPart", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                        oWin.CFNotSet_IsOtherMilenixPart = False
                    End If
                    bResult = oWin.CF_IsOtherMilenixPart
                End If
                If bResult Then
                    If oWin.CFNotSet_MultiplyManualPriceByQuantity Then
                        oWin.CF_MultiplyManualPriceByQuantity = CustomCondition("MultiplyManualPriceByQuantity", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                        oWin.CFNotSet_MultiplyManualPriceByQuantity = False
                    End If
                    bResult = oWin.CF_MultiplyManualPriceByQuantity
                End If
            End If
            If bResult Then
                'BEGIN OCS: ValueItem
                dValue = CustomValue("ReturnOtherPartQuantity", New CustomPricingValueParam(oUnitPm, m_iPriceBookID))
                'set the report price
                dReportPrice = dValue

                ' The quantity is multiplied into the existing Part Price, while dReportPrice
                ' keeps the bare quantity. For example, quantity 3 with a Part Price of 12.5
                ' stores 37.5, and the history entry shows operator "x" with report price 3.
                dValue = dValue * oUnitPm.GetPriceModValue("Part Price")

                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Part Price", dValue)
                AddPricingHistory("Part Price", dValue, k, -1, -1, -1, "x", 85398, dReportPrice, False)

            End If

            'BEGIN OCS: FormulaVariableString
            bResult = (oWin.iSeriesID = 28) AndAlso (oWin.QV129_HardwareAccessories_AwningMultiPointHardwareAnswer = "No Multi-Point Lock") AndAlso IsVisible(oWin.Q129_HardwareAccessories_AwningMultiPointHardware)
            ' The hardware colour charge applies to series 28 or 29 windows whose visible
            ' multi-point answer is "No Multi-Point Lock", where IsAllStat is False and IsAwning
            ' is True. The two branches differ only in series ID and share the cached conditions.
            If bResult Then
                If oWin.CFNotSet_IsAllStat Then
                    oWin.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsAllStat = False
                End If
                bResult = Not oWin.CF_IsAllStat
            End If
            If bResult Then
                If oWin.CFNotSet_IsAwning Then
                    oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsAwning = False
                End If
                bResult = oWin.CF_IsAwning
            End If
            If Not bResult Then
                bResult = (oWin.iSeriesID = 29) AndAlso (oWin.QV129_HardwareAccessories_AwningMultiPointHardwareAnswer = "No Multi-Point Lock") AndAlso IsVisible(oWin.Q129_HardwareAccessories_AwningMultiPointHardware)
                If bResult Then
                    If oWin.CFNotSet_IsAllStat Then
                        oWin.CF_IsAllStat = CustomCondition("IsAllStat", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                        oWin.CFNotSet_IsAllStat = False
                    End If
                    bResult = Not oWin.CF_IsAllStat
                End If
                If bResult Then
                    If oWin.CFNotSet_IsAwning Then
                        oWin.CF_IsAwning = CustomCondition("IsAwning", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                        oWin.CFNotSet_IsAwning = False
                    End If
                    bResult = oWin.CF_IsAwning
                End If
            End If
            If bResult Then
                'BEGIN OCS: LookupItem
                sLookup = oWin.QV107_HardwareAccessories_HardwareColorAnswer
                sLookupCode = String.Empty
                sPricingAction = "Hardware - CS-AW (106) Awn-MPT Color 2017"
                dValue = DataAccess.LookupPricingAttr(sPricingAction, "0", sLookup, sLookupCode, m_iPriceBookID)
                'set the report price
                dReportPrice = dValue

                ' Accumulates rather than replaces: the looked-up colour price is added to the
                ' current Hardware Color mod. For example, 10 already stored plus a lookup of 4
                ' stores 14, and the history entry shows "+" with report price 4.
                dValue = dValue + oUnitPm.GetPriceModValue("Hardware Color")
                'BEGIN OCS: PriceModItem
                oUnitPm.SetPriceModValue("Hardware Color", dValue)
                AddPricingHistory("Hardware Color", dValue, k, -1, -1, -1, "+", 84984, dReportPrice, False)

            End If

            'BEGIN OCS: FormulaVariableString
            If oWin.CFNotSet_IsMultiSlide Then
                oWin.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                oWin.CFNotSet_IsMultiSlide = False
            End If
            ' Collection pricing for the unit runs when IsMultiSlide holds and either
            ' RunCollectionPricing or IsCornerSection holds. IsMultiSlide is cached, so the
            ' corner-section branch rereads the same result, and a unit with IsMultiSlide False
            ' never reaches the call.
            bResult = oWin.CF_IsMultiSlide
            If bResult Then
                If oWin.CFNotSet_RunCollectionPricing Then
                    oWin.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_RunCollectionPricing = False
                End If
                bResult = oWin.CF_RunCollectionPricing
            End If
            If Not bResult Then
                If oWin.CFNotSet_IsCornerSection Then
                    oWin.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsCornerSection = False
                End If
                bResult = oWin.CF_IsCornerSection
                If bResult Then
                    If oWin.CFNotSet_IsMultiSlide Then
                        oWin.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                        oWin.CFNotSet_IsMultiSlide = False
                    End If
                    bResult = oWin.CF_IsMultiSlide
                End If
            End If
            If bResult Then
                ' Hands window k's data, its container and its index to
                ' GeneratePriceMods_PB7_R84826. oWs here is the set found by the search at the top
                ' of this iteration.
                GeneratePriceMods_PB7_R84826(oWrap, wrapProps, oWs, oWin, oGa, oUnitPm, k)
            End If


            ' Applies the same multi-slide test to each slab sub-unit, using the slab's own cached
            ' conditions. A matching slab is passed with its container and index d to
            ' GeneratePriceMods_PB7_R84827.
            For d = 0 To oUnitPm.lSubUnits(SubUnitTypes.Slab).Count - 1
                oAddToPm = oUnitPm.lSubUnits(SubUnitTypes.Slab).Item(d)
                oSlab = lSlabInfos(k)(d)

                'BEGIN OCS: FormulaVariableString
                If oSlab.CFNotSet_IsMultiSlide Then
                    oSlab.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                    oSlab.CFNotSet_IsMultiSlide = False
                End If
                bResult = oSlab.CF_IsMultiSlide
                If bResult Then
                    If oSlab.CFNotSet_RunCollectionPricing Then
                        oSlab.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                        oSlab.CFNotSet_RunCollectionPricing = False
                    End If
                    bResult = oSlab.CF_RunCollectionPricing
                End If
                If Not bResult Then
                    If oSlab.CFNotSet_IsCornerSection Then
                        oSlab.CF_IsCornerSection = CustomCondition("IsCornerSection", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                        oSlab.CFNotSet_IsCornerSection = False
                    End If
                    bResult = oSlab.CF_IsCornerSection
                    If bResult Then
                        If oSlab.CFNotSet_IsMultiSlide Then
                            oSlab.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oAddToPm, m_iPriceBookID))
                            oSlab.CFNotSet_IsMultiSlide = False
                        End If
                        bResult = oSlab.CF_IsMultiSlide
                    End If
                End If
                If bResult Then
                    GeneratePriceMods_PB7_R84827(oWrap, wrapProps, oWs, oWin, oGa, oUnitPm, k, oAddToPm, oSlab, d)
                End If

            Next

        Next

        ' Wrap-level collection pricing runs when window 0 is series 39, the wrap is not
        ' multi-slide and the wrap's RunCollectionPricing holds. GeneratePriceMods_PB7_R84828
        ' receives no unit container or index.
        oWin = lWinInfos(0)
        oGa = lGaInfos(0)
        oWs = lWsInfos(0)
        'BEGIN OCS: FormulaVariableString
        bResult = (oWin.iSeriesID = 39)
        If bResult Then
            If wrapProps.CFNotSet_IsMultiSlide Then
                wrapProps.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_IsMultiSlide = False
            End If
            bResult = Not wrapProps.CF_IsMultiSlide
        End If
        If bResult Then
            If wrapProps.CFNotSet_RunCollectionPricing Then
                wrapProps.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", New CustomPricingConditionParam(m_CommonPriceMods, m_iPriceBookID))
                wrapProps.CFNotSet_RunCollectionPricing = False
            End If
            bResult = wrapProps.CF_RunCollectionPricing
        End If
        If bResult Then
            GeneratePriceMods_PB7_R84828(oWrap, wrapProps, oWs, oWin, oGa)
        End If


        ' Final per-window pass. It applies the same series-39 test to each unit with that
        ' window's own cached conditions, after the wrap-level call above has already run.
        For k = 0 To iWindowCount - 1
            oUnitPm = m_lUnitPriceMods(k)
            oWin = lWinInfos(k)
            oGa = lGaInfos(k)

            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(oWin.oWindow) Then
                    oWs = lWsInfos(j)
                    Exit For
                End If
            Next

            'BEGIN OCS: FormulaVariableString
            bResult = (oWin.iSeriesID = 39)
            If bResult Then
                If oWin.CFNotSet_IsMultiSlide Then
                    oWin.CF_IsMultiSlide = CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_IsMultiSlide = False
                End If
                bResult = Not oWin.CF_IsMultiSlide
            End If
            If bResult Then
                If oWin.CFNotSet_RunCollectionPricing Then
                    oWin.CF_RunCollectionPricing = CustomCondition("RunCollectionPricing", New CustomPricingConditionParam(oUnitPm, m_iPriceBookID))
                    oWin.CFNotSet_RunCollectionPricing = False
                End If
                bResult = oWin.CF_RunCollectionPricing
            End If
            If bResult Then
                ' Passes the unit's container and index k, so GeneratePriceMods_PB7_R84829 can act
                ' on unit-level mods, unlike the wrap-level call.
                GeneratePriceMods_PB7_R84829(oWrap, wrapProps, oWs, oWin, oGa, oUnitPm, k)
            End If

        Next

    End Sub


End Class
