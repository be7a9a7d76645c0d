' Applies push-out and energy-performance price modifiers to each window, working through the unit
' price-mod containers in m_lUnitPriceMods and the window, glass and set arrays that are indexed
' in step with them. For each window it first finds a containing window set. It then runs a fixed
' sequence of rule blocks: two scale Push-Out (Venting), three replace Push-Out (Stat) with a
' looked-up attribute price, and one scales Push-Out (Stat) by a custom count, so that multiplier
' has to stay after the lookups. An inner loop then walks the window's main sub-units and sets
' Energy Performance on each one that qualifies. Each CustomCondition result is evaluated once per
' info object and then reused through its CFNotSet_ flag and CF_ field. Every change is recorded
' through AddPricingHistory.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports WeltaRia.AutoPricer
Imports ZALDETIA.Instrumentation

Imports WeltaRia.PKLibrary.NonCS_Pricing.PriceModContainer
Imports WeltaRia.PKLibrary.NonCS_Pricing.PriceModContainer.SubUnitVersionContainer

Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing

#Region "Pricing Functions"

    ' Formula file:	G:\ParaPlus\Data\G-2 Code Files\CS_PK\Formulas\AG PB8.def
    ' Formula tag:	-ps-sdapb8-
    ' Formula section:	67483
    ' Formula group:	Pricing
    ' Formula import option:	Measures Only [Old Code]
    ' Formula description:	AG PB8


    <JitInPKCaching> Private Sub GeneratePriceMods_PB8_S114(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)

        ' Single working values. With Option Strict Off, results from CustomValue and
        ' LookupPricingAttr and the Double literal 2.0 are converted to Single implicitly. dBase
        ' holds the operand written to the history record: the factor for "x" entries and the
        ' final value for "=" entries.
        Dim dValue, dBase As Single
        ' weSeries and weCategory are the key parts passed to LookupPricingAttr; in this method
        ' weCategory is always set to an empty string.
        Dim weSeries, weCategory, weProduct As String
        Dim weAttribute As String


        ' Price-mod container of the current main sub-unit; it is only used inside the
        ' energy-performance loop.
        Dim weSubUnitPM As NonCS_Pricing.PriceModContainer
        ' Shared accumulator for every rule. Each rule block begins by reassigning it from a
        ' model-answer test, so no result carries over from one block to the next.
        Dim wbApplies As Boolean
        ' Window-level container; every Push-Out get and set in the outer loop goes through it.
        Dim weUnitPM As NonCS_Pricing.PriceModContainer
        Dim weWindowInfo As WindowInfo_PB8
        Dim weWSInfo As WindowSetInfo_PB8 = Nothing
        Dim weGAInfo As GrilleAppInfo_PB8
        ' One index drives all per-window arrays, and a second index drives the per-sub-unit glass
        ' array.
        Dim iWindowIdx, iWindowsetIdx, iSubUnitIdx As Integer
        Dim weGlassInfo As GlassInfo_PB8


        ' The same iWindowIdx indexes m_lUnitPriceMods, lWinInfos, lGaInfos and lGlassInfos, so
        ' iWindowCount must not exceed any of their lengths. A count of zero does nothing.
        For iWindowIdx = 0 To iWindowCount - 1
            weUnitPM = Me.m_lUnitPriceMods(iWindowIdx) ' get the price mods for the window at the top of the loop
            weWindowInfo = lWinInfos(iWindowIdx) ' get the property data for the window at the top of the loop
            weGAInfo = lGaInfos(iWindowIdx) ' get the property data for the grille application of the window at the top of the loop

            ' Get the window's parent window set
            For iWindowsetIdx = 0 To iWindowsetCount - 1 ' loop through window set list
                ' Sets are scanned in list order, and the first one whose Windows collection
                ' contains this window's oWindow is kept.
                If lWsInfos(iWindowsetIdx).windowSet.Windows.Contains(weWindowInfo.oWindow) Then
                    weWSInfo = lWsInfos(iWindowsetIdx) ' window set at index within loop contains the window at the top of the loop so stop looking for a parent window set
                    Exit For ' we have found the parent window set so we can stop looking
                End If
            Next

            ' Push-Out (Venting)
            wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
            ' First of six venting alternatives: model answer "Push Out", complete unit, not a
            ' French casement. String tests are exact, case-sensitive matches under the default
            ' binary compare. AndAlso calls IsVisible only when the answer matches, and both must
            ' hold. The later alternatives run only while wbApplies is still False, so together
            ' they form an OR of AND chains.
            If wbApplies Then
                ' Lazy cache: a True CFNotSet_ flag means the custom condition has not yet been
                ' evaluated for this window. It is evaluated once, stored in the CF_ field, and
                ' the flag is cleared, so every later block reads the stored answer instead of
                ' calling CustomCondition again.
                If weWindowInfo.CFNotSet_IsCompleteUnit Then
                    weWindowInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                    weWindowInfo.CFNotSet_IsCompleteUnit = False
                End If
                ' Each step runs only while the chain is still true, so here IsFrenchCasement is
                ' evaluated only for complete units.
                wbApplies = weWindowInfo.CF_IsCompleteUnit
            End If
            If wbApplies Then
                ' All six venting alternatives require the cached French-casement answer to be
                ' False.
                If weWindowInfo.CFNotSet_IsFrenchCasement Then
                    weWindowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                    weWindowInfo.CFNotSet_IsFrenchCasement = False
                End If
                wbApplies = Not weWindowInfo.CF_IsFrenchCasement
            End If
            ' Second alternative: "Push Out", not a French casement, loose sash. It has no
            ' complete-unit test.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsFrenchCasement Then
                        weWindowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    wbApplies = Not weWindowInfo.CF_IsFrenchCasement
                End If
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseSash Then
                        weWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseSash
                End If
            End If
            ' Third alternative: "Push Out", not a French casement, loose frame.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsFrenchCasement Then
                        weWindowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    wbApplies = Not weWindowInfo.CF_IsFrenchCasement
                End If
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseFrame Then
                        weWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseFrame
                End If
            End If
            ' The fourth to sixth alternatives repeat the first three for the model answer "EP
            ' Push Out".
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsCompleteUnit Then
                        weWindowInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    wbApplies = weWindowInfo.CF_IsCompleteUnit
                End If
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsFrenchCasement Then
                        weWindowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    wbApplies = Not weWindowInfo.CF_IsFrenchCasement
                End If
            End If
            ' Fifth alternative: "EP Push Out", not a French casement, loose sash.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsFrenchCasement Then
                        weWindowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    wbApplies = Not weWindowInfo.CF_IsFrenchCasement
                End If
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseSash Then
                        weWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseSash
                End If
            End If
            ' Sixth alternative: "EP Push Out", not a French casement, loose frame.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsFrenchCasement Then
                        weWindowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsFrenchCasement = False
                    End If
                    wbApplies = Not weWindowInfo.CF_IsFrenchCasement
                End If
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseFrame Then
                        weWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseFrame
                End If
            End If
            ' Reached when any of the six alternatives held.
            If wbApplies Then
                dValue = CustomValue("ReturnNumberVenting", New CustomPricingValueParam(weUnitPM, m_iPriceBookID)) ' get the $ value from the custom value function
                dBase = dValue
                ' Scales rather than replaces. For example, a custom value of 3 and an existing
                ' modifier of 45 give 135. An existing 0 stays 0.
                dValue *= weUnitPM.GetPriceModValue("Push-Out (Venting)") ' multiply the $ by the existing pricing value to arrive at the total $ value for the item in question
                weUnitPM.SetPriceModValue("Push-Out (Venting)", dValue) ' set the new $ value for the pricing item
                ' The "x" operator marks this record as a multiplication, and dBase carries the
                ' factor (3 in the example) rather than the product.
                AddPricingHistory("Push-Out (Venting)", dValue, iWindowIdx, -1, SubUnitTypes.cNone, -1, "x", 87475, dBase, False) ' add a price history record

            End If


            ' Second venting rule. It requires a French casement, the opposite of all six
            ' alternatives above, so for a given window at most one of the two venting multipliers
            ' fires while CF_IsFrenchCasement keeps its cached value.
            wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
            If wbApplies Then
                If weWindowInfo.CFNotSet_IsFrenchCasement Then
                    weWindowInfo.CF_IsFrenchCasement = CustomCondition("IsFrenchCasement", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                    weWindowInfo.CFNotSet_IsFrenchCasement = False
                End If
                wbApplies = weWindowInfo.CF_IsFrenchCasement
            End If
            ' A loose sash is also required; this chain runs only after the French-casement test
            ' passes.
            If wbApplies Then
                If weWindowInfo.CFNotSet_IsLooseSash Then
                    weWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                    weWindowInfo.CFNotSet_IsLooseSash = False
                End If
                wbApplies = weWindowInfo.CF_IsLooseSash
            End If
            ' All five conditions in this chain must hold: Push Out, French casement, loose sash,
            ' IsSUAll and IsSubUnitIncludedSash.
            If wbApplies Then
                If weWindowInfo.CFNotSet_IsSUAll Then
                    weWindowInfo.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                    weWindowInfo.CFNotSet_IsSUAll = False
                End If
                wbApplies = weWindowInfo.CF_IsSUAll
            End If
            If wbApplies Then
                If weWindowInfo.CFNotSet_IsSubUnitIncludedSash Then
                    weWindowInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                    weWindowInfo.CFNotSet_IsSubUnitIncludedSash = False
                End If
                wbApplies = weWindowInfo.CF_IsSubUnitIncludedSash
            End If
            ' Fixed factor instead of a custom value: an existing 45 becomes 90.
            If wbApplies Then
                dValue = 0.0 ' initialize dValue
                ' Starting from 0.0, adding 2.0 gives a factor of 2, which is stored in dBase.
                dValue += 2.0
                dBase = dValue
                dValue *= weUnitPM.GetPriceModValue("Push-Out (Venting)") ' multiply the $ by the existing pricing value to arrive at the total $ value for the item in question
                weUnitPM.SetPriceModValue("Push-Out (Venting)", dValue) ' set the new $ value for the pricing item
                AddPricingHistory("Push-Out (Venting)", dValue, iWindowIdx, -1, SubUnitTypes.cNone, -1, "x", 87476, dBase, False) ' add a price history record

            End If


            ' Push-Out (Stat) - complete unit
            wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
            ' First Push-Out (Stat) lookup rule. It applies to four model answers, each combined
            ' with a complete unit.
            If wbApplies Then
                If weWindowInfo.CFNotSet_IsCompleteUnit Then
                    weWindowInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                    weWindowInfo.CFNotSet_IsCompleteUnit = False
                End If
                wbApplies = weWindowInfo.CF_IsCompleteUnit
            End If
            ' Second alternative: "Match Push Out Profile" with a complete unit.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Match Push Out Profile" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsCompleteUnit Then
                        weWindowInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    wbApplies = weWindowInfo.CF_IsCompleteUnit
                End If
            End If
            ' Third alternative: "EP Push Out" with a complete unit.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsCompleteUnit Then
                        weWindowInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    wbApplies = weWindowInfo.CF_IsCompleteUnit
                End If
            End If
            ' Fourth alternative: only "Match EP Push Out Profile" also has a frame-type
            ' condition.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Match EP Push Out Profile" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                ' The frame type must differ from "Beveled Direct Set" and its question must be
                ' visible. A hidden frame-type question therefore fails the rule even when its
                ' answer differs.
                wbApplies = (wbApplies AndAlso weWindowInfo.QV3_Unit_FrameTypeAnswer <> "Beveled Direct Set" AndAlso IsVisible(weWindowInfo.Q3_Unit_FrameType))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsCompleteUnit Then
                        weWindowInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    wbApplies = weWindowInfo.CF_IsCompleteUnit
                End If
            End If
            ' Any of the four alternatives leads to the same lookup.
            If wbApplies Then
                ' The model answer itself is the series key, so each of the four qualifying
                ' answers can carry its own price under the same attribute.
                weSeries = weWindowInfo.QV35_Unit_ModelAnswer
                weCategory = ""
                weAttribute = "CS Pushout Add - Stat - Complete Unit 2017"
                ' DirectCast raises InvalidCastException if this instance is not a VSAPKLibrary.
                ' The second argument is the fixed key "0".
                dValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(weAttribute, "0", weSeries, weCategory, m_iPriceBookID)
                dBase = dValue
                ' Replaces whatever Push-Out (Stat) held; the history records it with "=" and a
                ' base equal to the value.
                weUnitPM.SetPriceModValue("Push-Out (Stat)", dValue) ' set the new $ value for the pricing item
                AddPricingHistory("Push-Out (Stat)", dValue, iWindowIdx, -1, SubUnitTypes.cNone, -1, "=", 87478, dBase, False) ' add a price history record

            End If


            ' Push-Out (Stat) - sash only
            wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
            ' Sash-only rule: the same four model answers as above, each combined only with a
            ' loose sash.
            If wbApplies Then
                If weWindowInfo.CFNotSet_IsLooseSash Then
                    weWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                    weWindowInfo.CFNotSet_IsLooseSash = False
                End If
                wbApplies = weWindowInfo.CF_IsLooseSash
            End If
            ' Second alternative: "Match Push Out Profile" with a loose sash.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Match Push Out Profile" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseSash Then
                        weWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseSash
                End If
            End If
            ' Third alternative: "EP Push Out" with a loose sash.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseSash Then
                        weWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseSash
                End If
            End If
            ' Fourth alternative: "Match EP Push Out Profile" with a loose sash; unlike the
            ' complete-unit rule, there is no frame-type test.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Match EP Push Out Profile" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseSash Then
                        weWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseSash
                End If
            End If
            ' Any of the four alternatives leads to the same lookup.
            If wbApplies Then
                ' Here the series key comes from the window-hardware answer rather than the model
                ' answer, so the price varies with the hardware choice while the model only
                ' decides whether the rule applies.
                weSeries = weWindowInfo.QV110_HardwareAccessories_WindowHardwareAnswer
                weCategory = ""
                weAttribute = "CS Pushout Add - Venting - Sash Only 2017"
                dValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(weAttribute, "0", weSeries, weCategory, m_iPriceBookID)
                dBase = dValue
                ' A second writer of Push-Out (Stat). If the complete-unit rule also matched this
                ' window, its value is overwritten here.
                weUnitPM.SetPriceModValue("Push-Out (Stat)", dValue) ' set the new $ value for the pricing item
                AddPricingHistory("Push-Out (Stat)", dValue, iWindowIdx, -1, SubUnitTypes.cNone, -1, "=", 87479, dBase, False) ' add a price history record

            End If


            ' Push-Out (Stat) - frame only
            wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
            ' Frame-only rule: the same four model answers, each combined only with a loose frame.
            If wbApplies Then
                If weWindowInfo.CFNotSet_IsLooseFrame Then
                    weWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                    weWindowInfo.CFNotSet_IsLooseFrame = False
                End If
                wbApplies = weWindowInfo.CF_IsLooseFrame
            End If
            ' Second alternative: "Match Push Out Profile" with a loose frame.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Match Push Out Profile" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseFrame Then
                        weWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseFrame
                End If
            End If
            ' Third alternative: "EP Push Out" with a loose frame.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseFrame Then
                        weWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseFrame
                End If
            End If
            ' Fourth alternative: "Match EP Push Out Profile" with a loose frame.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Match EP Push Out Profile" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseFrame Then
                        weWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseFrame
                End If
            End If
            ' Any of the four alternatives leads to the same lookup.
            If wbApplies Then
                ' As in the complete-unit rule, the series key is the model answer.
                weSeries = weWindowInfo.QV35_Unit_ModelAnswer
                weCategory = ""
                weAttribute = "CS Pushout Add - Stat - Frame Only 2017"
                dValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(weAttribute, "0", weSeries, weCategory, m_iPriceBookID)
                dBase = dValue
                ' The last of the three Stat writers. When more than one of them matches, the
                ' value set here is the one that stands.
                weUnitPM.SetPriceModValue("Push-Out (Stat)", dValue) ' set the new $ value for the pricing item
                AddPricingHistory("Push-Out (Stat)", dValue, iWindowIdx, -1, SubUnitTypes.cNone, -1, "=", 87480, dBase, False) ' add a price history record

            End If


            ' Push-Out (Stat) - quantity multiplier
            wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
            ' Quantity multiplier. It covers only "Push Out" and "EP Push Out", each with a
            ' complete unit, loose sash or loose frame. Windows using the Match profile answers
            ' keep the unmultiplied lookup price. Every combination here also matches one of the
            ' three lookup rules above, so the factor always lands on a value that was just looked
            ' up.
            If wbApplies Then
                If weWindowInfo.CFNotSet_IsCompleteUnit Then
                    weWindowInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                    weWindowInfo.CFNotSet_IsCompleteUnit = False
                End If
                wbApplies = weWindowInfo.CF_IsCompleteUnit
            End If
            ' Second alternative: "Push Out" with a loose sash.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseSash Then
                        weWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseSash
                End If
            End If
            ' Third alternative: "Push Out" with a loose frame.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseFrame Then
                        weWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseFrame
                End If
            End If
            ' Fourth to sixth alternatives: the same three conditions for "EP Push Out".
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsCompleteUnit Then
                        weWindowInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsCompleteUnit = False
                    End If
                    wbApplies = weWindowInfo.CF_IsCompleteUnit
                End If
            End If
            ' Fifth alternative: "EP Push Out" with a loose sash.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseSash Then
                        weWindowInfo.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseSash = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseSash
                End If
            End If
            ' Sixth alternative: "EP Push Out" with a loose frame.
            If Not wbApplies Then
                wbApplies = (weWindowInfo.QV35_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(weWindowInfo.Q35_Unit_Model))
                If wbApplies Then
                    If weWindowInfo.CFNotSet_IsLooseFrame Then
                        weWindowInfo.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(weUnitPM, m_iPriceBookID))
                        weWindowInfo.CFNotSet_IsLooseFrame = False
                    End If
                    wbApplies = weWindowInfo.CF_IsLooseFrame
                End If
            End If
            ' This block must stay after the three lookup blocks. If it ran earlier, the factor
            ' would apply to a value that a lookup then overwrites.
            If wbApplies Then
                dValue = CustomValue("ReturnNumberStat", New CustomPricingValueParam(weUnitPM, m_iPriceBookID)) ' get the $ value from the custom value function
                dBase = dValue
                ' For example, a looked-up 60 and a ReturnNumberStat of 2 give 120; the history
                ' record keeps 2 as its base.
                dValue *= weUnitPM.GetPriceModValue("Push-Out (Stat)") ' multiply the $ by the existing pricing value to arrive at the total $ value for the item in question
                weUnitPM.SetPriceModValue("Push-Out (Stat)", dValue) ' set the new $ value for the pricing item
                AddPricingHistory("Push-Out (Stat)", dValue, iWindowIdx, -1, SubUnitTypes.cNone, -1, "x", 87481, dBase, False) ' add a price history record

            End If


            ' ==================================
            ' ENERGY PERFORM START
            ' ==================================
            ' Loop through each glass sub unit
            For iSubUnitIdx = 0 To weUnitPM.lSubUnits(SubUnitTypes.cMain).Count - 1
                ' The sub-unit container is both the target of the set and the argument of every
                ' custom condition and value below.
                weSubUnitPM = weUnitPM.lSubUnits(SubUnitTypes.cMain)(iSubUnitIdx)
                ' Glass info paired with the sub-unit by position.
                weGlassInfo = lGlassInfos(iWindowIdx)(iSubUnitIdx)

                ' First of four energy-performance alternatives, keyed on the glass-level model
                ' answer (QV80) rather than the window's QV35. This one is "EP Crank Out".
                wbApplies = (weGlassInfo.QV80_Unit_ModelAnswer = "EP Crank Out" AndAlso IsVisible(weGlassInfo.Q80_Unit_Model))
                If wbApplies Then
                    ' Conditions here are evaluated against the sub-unit container and cached on
                    ' the glass info, so each sub-unit gets its own answers.
                    If weGlassInfo.CFNotSet_IsComponentPartKit Then
                        weGlassInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                        weGlassInfo.CFNotSet_IsComponentPartKit = False
                    End If
                    ' Every alternative demands the same five exclusions: component part kit,
                    ' loose glass, loose grille, loose screen and spring screen conversion kit.
                    ' The chain stops at the first exclusion that is true.
                    wbApplies = Not weGlassInfo.CF_IsComponentPartKit
                End If
                If wbApplies Then
                    If weGlassInfo.CFNotSet_IsLooseGlass Then
                        weGlassInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                        weGlassInfo.CFNotSet_IsLooseGlass = False
                    End If
                    wbApplies = Not weGlassInfo.CF_IsLooseGlass
                End If
                If wbApplies Then
                    If weGlassInfo.CFNotSet_IsLooseGrille Then
                        weGlassInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                        weGlassInfo.CFNotSet_IsLooseGrille = False
                    End If
                    wbApplies = Not weGlassInfo.CF_IsLooseGrille
                End If
                If wbApplies Then
                    If weGlassInfo.CFNotSet_IsLooseScreen Then
                        weGlassInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                        weGlassInfo.CFNotSet_IsLooseScreen = False
                    End If
                    wbApplies = Not weGlassInfo.CF_IsLooseScreen
                End If
                If wbApplies Then
                    If weGlassInfo.CFNotSet_IsSpringScreenConversionKit Then
                        weGlassInfo.CF_IsSpringScreenConversionKit = CustomCondition("IsSpringScreenConversionKit", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                        weGlassInfo.CFNotSet_IsSpringScreenConversionKit = False
                    End If
                    wbApplies = Not weGlassInfo.CF_IsSpringScreenConversionKit
                End If
                ' Second alternative: "Match EP Crank Out Profile", with the frame type answered
                ' "Sash Set" and its question visible.
                If Not wbApplies Then
                    wbApplies = (weGlassInfo.QV80_Unit_ModelAnswer = "Match EP Crank Out Profile" AndAlso IsVisible(weGlassInfo.Q80_Unit_Model))
                    ' A hidden or different frame type fails this alternative before any custom
                    ' condition is called.
                    wbApplies = (wbApplies AndAlso weGlassInfo.QV185_Unit_FrameTypeAnswer = "Sash Set" AndAlso IsVisible(weGlassInfo.Q185_Unit_FrameType))
                    If wbApplies Then
                        ' The exclusions repeat here, but values cached by the first alternative
                        ' are reused. A sub-unit excluded there fails here too.
                        If weGlassInfo.CFNotSet_IsComponentPartKit Then
                            weGlassInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsComponentPartKit = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsComponentPartKit
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsLooseGlass Then
                            weGlassInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsLooseGlass = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsLooseGlass
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsLooseGrille Then
                            weGlassInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsLooseGrille = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsLooseGrille
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsLooseScreen Then
                            weGlassInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsLooseScreen = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsLooseScreen
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsSpringScreenConversionKit Then
                            weGlassInfo.CF_IsSpringScreenConversionKit = CustomCondition("IsSpringScreenConversionKit", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsSpringScreenConversionKit = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsSpringScreenConversionKit
                    End If
                End If
                ' Third alternative: "EP Push Out", with no frame-type condition.
                If Not wbApplies Then
                    wbApplies = (weGlassInfo.QV80_Unit_ModelAnswer = "EP Push Out" AndAlso IsVisible(weGlassInfo.Q80_Unit_Model))
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsComponentPartKit Then
                            weGlassInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsComponentPartKit = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsComponentPartKit
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsLooseGlass Then
                            weGlassInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsLooseGlass = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsLooseGlass
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsLooseGrille Then
                            weGlassInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsLooseGrille = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsLooseGrille
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsLooseScreen Then
                            weGlassInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsLooseScreen = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsLooseScreen
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsSpringScreenConversionKit Then
                            weGlassInfo.CF_IsSpringScreenConversionKit = CustomCondition("IsSpringScreenConversionKit", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsSpringScreenConversionKit = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsSpringScreenConversionKit
                    End If
                End If
                ' Fourth alternative: "Match EP Push Out Profile", which again requires a visible
                ' "Sash Set" frame type.
                If Not wbApplies Then
                    wbApplies = (weGlassInfo.QV80_Unit_ModelAnswer = "Match EP Push Out Profile" AndAlso IsVisible(weGlassInfo.Q80_Unit_Model))
                    wbApplies = (wbApplies AndAlso weGlassInfo.QV185_Unit_FrameTypeAnswer = "Sash Set" AndAlso IsVisible(weGlassInfo.Q185_Unit_FrameType))
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsComponentPartKit Then
                            weGlassInfo.CF_IsComponentPartKit = CustomCondition("IsComponentPartKit", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsComponentPartKit = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsComponentPartKit
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsLooseGlass Then
                            weGlassInfo.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsLooseGlass = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsLooseGlass
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsLooseGrille Then
                            weGlassInfo.CF_IsLooseGrille = CustomCondition("IsLooseGrille", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsLooseGrille = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsLooseGrille
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsLooseScreen Then
                            weGlassInfo.CF_IsLooseScreen = CustomCondition("IsLooseScreen", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsLooseScreen = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsLooseScreen
                    End If
                    If wbApplies Then
                        If weGlassInfo.CFNotSet_IsSpringScreenConversionKit Then
                            weGlassInfo.CF_IsSpringScreenConversionKit = CustomCondition("IsSpringScreenConversionKit", New CustomPricingConditionParam(weSubUnitPM, m_iPriceBookID))
                            weGlassInfo.CFNotSet_IsSpringScreenConversionKit = False
                        End If
                        wbApplies = Not weGlassInfo.CF_IsSpringScreenConversionKit
                    End If
                End If
                ' Reached when any of the four alternatives held for this sub-unit.
                If wbApplies Then
                    ' The custom value is computed for this sub-unit's container, so each
                    ' qualifying sub-unit can receive a different amount.
                    dValue = CustomValue("ReturnEnergyPerformanceAdd", New CustomPricingValueParam(weSubUnitPM, m_iPriceBookID))
                    dBase = dValue
                    ' Replaces the sub-unit's Energy Performance value; the window-level container
                    ' is not touched.
                    weSubUnitPM.SetPriceModValue("Energy Performance", dValue) ' set the new $ value for the pricing item
                    ' Unlike the window-level records, this one carries the sub-unit index and
                    ' SubUnitTypes.cMain, so the history entry points at the exact sub-unit.
                    AddPricingHistory("Energy Performance", dValue, iWindowIdx, iSubUnitIdx, SubUnitTypes.cMain, -1, "=", 87482, dBase, False) ' add a price history record

                End If

            Next
            ' ==================================
            ' ENERGY PERFORM END
            ' ==================================

        Next


    End Sub

#End Region

End Class
