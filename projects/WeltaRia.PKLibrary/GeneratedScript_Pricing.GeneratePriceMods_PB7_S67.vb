' Applies the non-standard size pricing rules to every unit of a quote, working through the units
' by index and, inside each unit, through the price mods of its panel sub-units. Each rule is a
' chain of field tests and named conditions, joined into AND steps and OR alternatives through one
' Boolean. Each condition is asked of CustomCondition at most once per window or slab info in this
' method, and its answer is cached on that info object and never reset here. A rule that passes
' writes a value into the unit or panel price mod with SetPriceModValue and logs the same change
' with AddPricingHistory. The formula and multiplier rules read the base price back before writing
' it, so their results depend on what earlier rules for the same unit have already written.
Option Explicit On
Option Strict On
Imports System
Imports System.Drawing.Printing
Imports System.Collections
Imports System.Collections.Generic 'ICollection
Imports System.Math
Imports System.Windows.Forms
Imports WeltaRia.PKLibrary.PKUtilityFunctions
Imports WeltaRia


Partial Public Class GeneratedScript_Pricing : Inherits NonCS_Pricing


    ''' <summary>
    ''' Applies the non-standard size rules to every unit in the quote: a frame charge, panel
    ''' charges, a flat non-standard size charge, a formula amount added to the base price, and a
    ''' series multiplier on the base price. The rules run in a fixed order, and later ones read
    ''' values that earlier ones wrote, so reordering the blocks changes prices. Every change is
    ''' also written to the pricing history.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S67(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' Holds the value each rule writes and is reused from rule to rule. It is Single, and
        ' Option Strict On forbids implicit narrowing, so every CustomValue result goes through
        ' CSng before it lands here.
        Dim dUnitPriceModSubUnitPrice As Single
        ' Holds what the history records as the change: the new value itself for "=" entries, the
        ' added formula amount for "+", and the looked-up multiplier for "x". It is copied before
        ' the base price is folded in, so it keeps the raw amount.
        Dim dChangeValue As Single
        Dim oGaInfo As GrilleAppInfo_PB7
        ' The unit index is passed to every history entry, panel entries included, so each entry
        ' can be matched to its unit.
        Dim iWinCtr As Integer
        Dim wsInfo As WindowSetInfo_PB7 = Nothing
        Dim iWindowsetCtr As Integer
        ' Carries the running result of the current rule. Every rule opens by assigning it from a
        ' plain field test, so no earlier rule's outcome leaks in. Within a rule, If Not
        ' bCheckBool starts the next OR alternative and If bCheckBool continues the AND chain.
        Dim bCheckBool As Boolean
        ' These three strings are filled only for the multiplier lookups at the end of the unit
        ' loop, and they are reassigned before each lookup.
        Dim sCategory As String
        Dim sItem As String
        Dim sAttribute As String
        Dim oWinPriceMod As PriceModContainer
        ' Index of the panel within the unit's kPanel list, passed to panel history entries
        ' together with the unit index.
        Dim iPanelCtr As Integer
        Dim oPanelPriceMod As PriceModContainer
        ' Per-unit info whose CF_ fields cache condition answers for the whole unit, so rules
        ' later in the loop body read answers stored by earlier ones.
        Dim oWinInfo As WindowInfo_PB7
        ' Per-panel info that carries its own condition cache and the panel-level sidelite and
        ' nominal size answers.
        Dim oSlabInfo As SlabInfo_PB7

        ' The window index ties m_lUnitPriceMods, lWinInfos and lGaInfos together. Each must hold
        ' at least iWindowCount entries, in the same order. A count of zero does nothing.
        For iWinCtr = 0 To iWindowCount - 1
            ' The unit-level price mod receives the frame, flat charge and base price writes, and
            ' every window condition and value is computed with it. Panel rules use their own
            ' sub-unit containers instead.
            oWinPriceMod = m_lUnitPriceMods(iWinCtr)
            oWinInfo = lWinInfos(iWinCtr)
            oGaInfo = lGaInfos(iWinCtr)

            For iWindowsetCtr = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowsetCtr).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    wsInfo = lWsInfos(iWindowsetCtr)
                    Exit For
                End If
            Next


            ' Frame rule: a visible "Fixed - Direct Set" sidelite answer on a non-vinyl exterior
            ' door sets the frame charge to 0. Every term must hold, and the first false one ends
            ' the chain.
            bCheckBool = oWinInfo.QV2_Unit_SideliteOperationAnswer = "Fixed - Direct Set" AndAlso IsVisible(oWinInfo.Q2_Unit_SideliteOperation)
            If bCheckBool Then
                ' The CFNotSet_ flag caches the CustomCondition result on the info object. Each
                ' named condition is therefore evaluated at most once per unit, however many rules
                ' test it, and later rules reuse the cached answer. Each step runs only while
                ' bCheckBool is still true, so a condition is never evaluated when an earlier term
                ' of its rule has already failed.
                If oWinInfo.CFNotSet_IsVinyl Then
                    ' CustomCondition is asked with the unit price mod and the current price book
                    ' ID. The CBool result is what the cache stores and what every later rule on
                    ' this unit reads.
                    oWinInfo.CF_IsVinyl = CBool(CustomCondition("IsVinyl", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' A vinyl unit ends the frame rule here, so IsExteriorDoor stays unevaluated on
                ' oWinInfo, and no later rule in this method reads that unit-level answer.
                bCheckBool = Not oWinInfo.CF_IsVinyl
            End If
            If bCheckBool Then
                ' This exterior-door answer is the unit's, computed with the unit price mod.
                ' Panels keep their own exterior-door answers on their slab info.
                If oWinInfo.CFNotSet_IsExteriorDoor Then
                    oWinInfo.CF_IsExteriorDoor = CBool(CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsExteriorDoor = False
                End If
                bCheckBool = oWinInfo.CF_IsExteriorDoor
            End If
            If bCheckBool Then
                ' When any term fails, the frame value is not written, keeps whatever it held
                ' before this method ran, and gets no history entry.
                dUnitPriceModSubUnitPrice = 0
                ' For "=" entries the change value recorded is the value itself, here 0.
                dChangeValue = dUnitPriceModSubUnitPrice
                oWinPriceMod.SetPriceModValue("Non-Standard Size Frame", 0)
                ' Unit-level history entries pass -1 for the panel index and -1 cast to
                ' SubUnitTypes. Panel entries pass iPanelCtr and kPanel instead.
                AddPricingHistory("Non-Standard Size Frame", 0, iWinCtr, -1, CType(-1, SubUnitTypes), -1, "=", 85947, dChangeValue, False)
            End If


            ' The panel count comes from the panel sub-unit price mods, not from lSlabInfos.
            ' lSlabInfos(iWinCtr) must therefore hold at least that many entries, in the same
            ' order.
            For iPanelCtr = 0 To m_lUnitPriceMods(iWinCtr).lSubUnits(SubUnitTypes.kPanel).Count - 1
                ' Panel conditions and values are computed with this sub-unit container rather
                ' than the unit price mod, and the panel writes below go to it.
                oPanelPriceMod = m_lUnitPriceMods(iWinCtr).lSubUnits(SubUnitTypes.kPanel)(iPanelCtr)
                ' Each panel has its own slab info and therefore its own condition cache, so two
                ' panels of one unit each evaluate IsExteriorDoor and the rest separately, even
                ' when the answers match.
                oSlabInfo = lSlabInfos(iWinCtr)(iPanelCtr)


                ' The panel charge is an OR of six alternatives. The first three need custom
                ' sizing 3, 2 or 4, together with a non-Oversized nominal size, not custom
                ' stile-and-rail, an exterior door, no remod exception, not special raised panel
                ' and not VistaLuxe. The last three need a custom size unit that is multi-slide, a
                ' folding door or a folding window priced as a door, and not special raised panel.
                ' Panel conditions are cached on the slab info and evaluated with the panel price
                ' mod, separately from the window's.
                bCheckBool = oSlabInfo.iCustomSizing = 3 AndAlso oSlabInfo.QV79_Unit_NominalSizeAnswer <> "Oversized"
                ' Example: a slab with custom sizing 3 and a nominal answer other than "Oversized"
                ' passes this test and then needs all four remaining terms. If IsVistaLuxe comes
                ' back true, the chain fails at the last step with the other three answers already
                ' cached.
                If bCheckBool Then
                    If oSlabInfo.CFNotSet_IsCustomStileRailDoor Then
                        oSlabInfo.CF_IsCustomStileRailDoor = CBool(CustomCondition("IsCustomStileRailDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                        oSlabInfo.CFNotSet_IsCustomStileRailDoor = False
                    End If
                    ' A custom stile-and-rail slab fails all three sizing alternatives on this
                    ' cached answer, because each of them requires it to be false.
                    bCheckBool = Not oSlabInfo.CF_IsCustomStileRailDoor
                End If
                If bCheckBool Then
                    If oSlabInfo.CFNotSet_IsExteriorDoor Then
                        oSlabInfo.CF_IsExteriorDoor = CBool(CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                        oSlabInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCheckBool = oSlabInfo.CF_IsExteriorDoor
                End If
                If bCheckBool Then
                    If oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                        oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = CBool(CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                        oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                    End If
                    ' The remod exception is asked only for an exterior slab that is not custom
                    ' stile-and-rail and has custom sizing 2, 3 or 4.
                    bCheckBool = Not oSlabInfo.CF_IsRemodbyCustomSizeForPricingException
                End If
                If bCheckBool Then
                    If oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor Then
                        oSlabInfo.CF_IsSpecialRaisedPanelDoor = CBool(CustomCondition("IsSpecialRaisedPanelDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                        oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                    End If
                    bCheckBool = Not oSlabInfo.CF_IsSpecialRaisedPanelDoor
                End If
                If bCheckBool Then
                    If oSlabInfo.CFNotSet_IsVistaLuxe Then
                        oSlabInfo.CF_IsVistaLuxe = CBool(CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                        oSlabInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCheckBool = Not oSlabInfo.CF_IsVistaLuxe
                End If

                ' Runs only when every earlier alternative failed. Once bCheckBool is true, all
                ' remaining alternatives are skipped and their conditions stay unevaluated.
                If Not bCheckBool Then 'Or Condition
                    ' Custom sizing holds one value, so at most one of the three sizing
                    ' alternatives gets past its opening test. When the first alternative failed
                    ' at a condition, sizing was 3 and this one stops here without any call. When
                    ' it failed at the sizing test, these conditions are evaluated here for the
                    ' first time.
                    bCheckBool = oSlabInfo.iCustomSizing = 2 AndAlso oSlabInfo.QV79_Unit_NominalSizeAnswer <> "Oversized"
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsCustomStileRailDoor Then
                            oSlabInfo.CF_IsCustomStileRailDoor = CBool(CustomCondition("IsCustomStileRailDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsCustomStileRailDoor = False
                        End If
                        bCheckBool = Not oSlabInfo.CF_IsCustomStileRailDoor
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsExteriorDoor Then
                            oSlabInfo.CF_IsExteriorDoor = CBool(CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bCheckBool = oSlabInfo.CF_IsExteriorDoor
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                            oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = CBool(CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                        End If
                        bCheckBool = Not oSlabInfo.CF_IsRemodbyCustomSizeForPricingException
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CBool(CustomCondition("IsSpecialRaisedPanelDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bCheckBool = Not oSlabInfo.CF_IsSpecialRaisedPanelDoor
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsVistaLuxe Then
                            oSlabInfo.CF_IsVistaLuxe = CBool(CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsVistaLuxe = False
                        End If
                        bCheckBool = Not oSlabInfo.CF_IsVistaLuxe
                    End If
                End If

                If Not bCheckBool Then 'Or Condition
                    ' Sizing 4 reaches this point only after the sizing-3 and sizing-2
                    ' alternatives both failed at their opening tests, so the conditions below are
                    ' computed here unless they are already cached on the slab info.
                    bCheckBool = oSlabInfo.iCustomSizing = 4 AndAlso oSlabInfo.QV79_Unit_NominalSizeAnswer <> "Oversized"
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsCustomStileRailDoor Then
                            oSlabInfo.CF_IsCustomStileRailDoor = CBool(CustomCondition("IsCustomStileRailDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsCustomStileRailDoor = False
                        End If
                        bCheckBool = Not oSlabInfo.CF_IsCustomStileRailDoor
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsExteriorDoor Then
                            oSlabInfo.CF_IsExteriorDoor = CBool(CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsExteriorDoor = False
                        End If
                        bCheckBool = oSlabInfo.CF_IsExteriorDoor
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException Then
                            oSlabInfo.CF_IsRemodbyCustomSizeForPricingException = CBool(CustomCondition("IsRemodbyCustomSizeForPricingException", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsRemodbyCustomSizeForPricingException = False
                        End If
                        bCheckBool = Not oSlabInfo.CF_IsRemodbyCustomSizeForPricingException
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CBool(CustomCondition("IsSpecialRaisedPanelDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bCheckBool = Not oSlabInfo.CF_IsSpecialRaisedPanelDoor
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsVistaLuxe Then
                            oSlabInfo.CF_IsVistaLuxe = CBool(CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsVistaLuxe = False
                        End If
                        bCheckBool = Not oSlabInfo.CF_IsVistaLuxe
                    End If
                End If

                ' These three alternatives ignore custom sizing and the Oversized answer;
                ' IsCustomSizeUnit is what gates them.
                If Not bCheckBool Then
                    ' IsCustomSizeUnit is evaluated at most once for the three alternatives below.
                    ' If it is false, the fifth and sixth alternatives fail at once on the cached
                    ' answer without another call.
                    If oSlabInfo.CFNotSet_IsCustomSizeUnit Then
                        oSlabInfo.CF_IsCustomSizeUnit = CBool(CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                        oSlabInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCheckBool = oSlabInfo.CF_IsCustomSizeUnit
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsMultiSlide Then
                            oSlabInfo.CF_IsMultiSlide = CBool(CustomCondition("IsMultiSlide", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsMultiSlide = False
                        End If
                        ' Example: a custom size multi-slide slab whose VistaLuxe answer is true
                        ' fails the first three alternatives whatever its sizing, but it passes
                        ' here as long as it is not special raised panel, because these last three
                        ' alternatives never test VistaLuxe.
                        bCheckBool = oSlabInfo.CF_IsMultiSlide
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CBool(CustomCondition("IsSpecialRaisedPanelDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        ' IsSpecialRaisedPanelDoor may already be cached from the first three
                        ' alternatives, and a true answer rules out every alternative, since all
                        ' six require it to be false.
                        bCheckBool = Not oSlabInfo.CF_IsSpecialRaisedPanelDoor
                    End If
                End If

                If Not bCheckBool Then
                    If oSlabInfo.CFNotSet_IsCustomSizeUnit Then
                        oSlabInfo.CF_IsCustomSizeUnit = CBool(CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                        oSlabInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCheckBool = oSlabInfo.CF_IsCustomSizeUnit
                    If bCheckBool Then
                        ' A custom size unit reaches this test when it is not multi-slide or when
                        ' it is special raised panel. In the second case the cached raised-panel
                        ' answer fails this alternative too.
                        If oSlabInfo.CFNotSet_IsFoldingDoor Then
                            oSlabInfo.CF_IsFoldingDoor = CBool(CustomCondition("IsFoldingDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsFoldingDoor = False
                        End If
                        bCheckBool = oSlabInfo.CF_IsFoldingDoor
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CBool(CustomCondition("IsSpecialRaisedPanelDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bCheckBool = Not oSlabInfo.CF_IsSpecialRaisedPanelDoor
                    End If
                End If

                If Not bCheckBool Then
                    If oSlabInfo.CFNotSet_IsCustomSizeUnit Then
                        oSlabInfo.CF_IsCustomSizeUnit = CBool(CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                        oSlabInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCheckBool = oSlabInfo.CF_IsCustomSizeUnit
                    If bCheckBool Then
                        ' This is the last chance for the panel charge: a folding window priced as
                        ' a door. Its answer is asked only after the multi-slide and folding door
                        ' alternatives have failed for a custom size unit.
                        If oSlabInfo.CFNotSet_IsFoldingWindowPricedAsDoor Then
                            oSlabInfo.CF_IsFoldingWindowPricedAsDoor = CBool(CustomCondition("IsFoldingWindowPricedAsDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsFoldingWindowPricedAsDoor = False
                        End If
                        bCheckBool = oSlabInfo.CF_IsFoldingWindowPricedAsDoor
                    End If
                    If bCheckBool Then
                        If oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor Then
                            oSlabInfo.CF_IsSpecialRaisedPanelDoor = CBool(CustomCondition("IsSpecialRaisedPanelDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                            oSlabInfo.CFNotSet_IsSpecialRaisedPanelDoor = False
                        End If
                        bCheckBool = Not oSlabInfo.CF_IsSpecialRaisedPanelDoor
                    End If
                End If

                ' When no alternative is true, the panel's "Non-Standard Size Panel" value is left
                ' as it was and no history entry is written for it here.
                If bCheckBool Then
                    ' The custom value is converted to Single before it is stored. The history
                    ' records it as both the new value and the change.
                    dUnitPriceModSubUnitPrice = CSng(CustomValue("ReturnNonStandardXDPanelCharge", New CustomPricingValueParam(oPanelPriceMod, Me.m_iPriceBookID)))
                    dChangeValue = dUnitPriceModSubUnitPrice
                    oPanelPriceMod.SetPriceModValue("Non-Standard Size Panel", dUnitPriceModSubUnitPrice)
                    ' This entry is logged with its own number, separate from the zero entry
                    ' below, so the two writes to the same panel can be told apart.
                    AddPricingHistory("Non-Standard Size Panel", dUnitPriceModSubUnitPrice, iWinCtr, iPanelCtr, SubUnitTypes.kPanel, -1, "=", 85948, dChangeValue, False)
                End If


                ' This zero rule must stay after the charge. For a visible "Fixed - Direct Set"
                ' sidelite on a non-vinyl exterior door, it overwrites the panel charge just set
                ' with 0. Both history entries remain, so the log shows the charge followed by the
                ' reset.
                bCheckBool = oSlabInfo.QV31_Unit_SideliteOperationAnswer = "Fixed - Direct Set" AndAlso IsVisible(oSlabInfo.Q31_Unit_SideliteOperation)
                ' This rule reassigns bCheckBool from scratch and does not depend on whether the
                ' charge rule passed, so a panel that got no charge can still have its value
                ' written to 0 here.
                If bCheckBool Then
                    If oSlabInfo.CFNotSet_IsVinyl Then
                        ' Panel-level IsVinyl is asked with the panel price mod and cached on the
                        ' slab info, separately from the unit's CF_IsVinyl used by the frame rule.
                        oSlabInfo.CF_IsVinyl = CBool(CustomCondition("IsVinyl", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                        oSlabInfo.CFNotSet_IsVinyl = False
                    End If
                    bCheckBool = Not oSlabInfo.CF_IsVinyl
                End If
                If bCheckBool Then
                    If oSlabInfo.CFNotSet_IsExteriorDoor Then
                        ' When one of the first three charge alternatives reached its
                        ' exterior-door step, this answer is already cached and no new call is
                        ' made.
                        oSlabInfo.CF_IsExteriorDoor = CBool(CustomCondition("IsExteriorDoor", New CustomPricingConditionParam(oPanelPriceMod, Me.m_iPriceBookID)))
                        oSlabInfo.CFNotSet_IsExteriorDoor = False
                    End If
                    bCheckBool = oSlabInfo.CF_IsExteriorDoor
                End If
                If bCheckBool Then
                    dUnitPriceModSubUnitPrice = 0
                    dChangeValue = dUnitPriceModSubUnitPrice
                    oPanelPriceMod.SetPriceModValue("Non-Standard Size Panel", 0)
                    AddPricingHistory("Non-Standard Size Panel", 0, iWinCtr, iPanelCtr, SubUnitTypes.kPanel, -1, "=", 85970, dChangeValue, False)
                End If


            Next


            ' Flat charge rule: a rectangle with custom sizing 2, 4 or 3, not Oversized, and a
            ' non-vinyl swinging-door transom that is neither VistaLuxe nor
            ' CsmtProfileDoorTransom. This rule requires CsmtProfileDoorTransom to be false, while
            ' every formula alternative below requires it true, so a unit never gets both this
            ' charge and the formula addition.
            bCheckBool = oWinInfo.iShape = WindowTypes.kRectangle AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bCheckBool Then
                ' The unit's IsVinyl answer is reused from the frame rule when that rule got past
                ' its sidelite test. Otherwise it is computed here first and reused by the formula
                ' rule below.
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CBool(CustomCondition("IsVinyl", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bCheckBool = Not oWinInfo.CF_IsVinyl
            End If
            If bCheckBool Then
                If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                    oWinInfo.CF_IsSwingingDoorTransom = CBool(CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                ' Only swinging-door transoms can receive the flat charge. Sliding-door transoms
                ' are not tested in this rule.
                bCheckBool = oWinInfo.CF_IsSwingingDoorTransom
            End If
            If bCheckBool Then
                If oWinInfo.CFNotSet_IsVistaLuxe Then
                    oWinInfo.CF_IsVistaLuxe = CBool(CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsVistaLuxe = False
                End If
                bCheckBool = Not oWinInfo.CF_IsVistaLuxe
            End If
            If bCheckBool Then
                If oWinInfo.CFNotSet_CsmtProfileDoorTransom Then
                    oWinInfo.CF_CsmtProfileDoorTransom = CBool(CustomCondition("CsmtProfileDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_CsmtProfileDoorTransom = False
                End If
                bCheckBool = Not oWinInfo.CF_CsmtProfileDoorTransom
            End If

            If Not bCheckBool Then 'Or Condition
                ' This is the same chain with sizing 4. Because sizing holds one value, when the
                ' sizing-2 alternative failed at a condition, this one fails at its opening test
                ' and the following sizing-3 one does too.
                bCheckBool = oWinInfo.iShape = WindowTypes.kRectangle AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CBool(CustomCondition("IsVinyl", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCheckBool = Not oWinInfo.CF_IsVinyl
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                        oWinInfo.CF_IsSwingingDoorTransom = CBool(CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCheckBool = oWinInfo.CF_IsSwingingDoorTransom
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsVistaLuxe Then
                        oWinInfo.CF_IsVistaLuxe = CBool(CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCheckBool = Not oWinInfo.CF_IsVistaLuxe
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_CsmtProfileDoorTransom Then
                        oWinInfo.CF_CsmtProfileDoorTransom = CBool(CustomCondition("CsmtProfileDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_CsmtProfileDoorTransom = False
                    End If
                    bCheckBool = Not oWinInfo.CF_CsmtProfileDoorTransom
                End If
            End If

            If Not bCheckBool Then 'Or Condition
                ' The order of the sizing alternatives does not change the outcome, because only
                ' the one matching iCustomSizing can pass its opening test.
                bCheckBool = oWinInfo.iShape = WindowTypes.kRectangle AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CBool(CustomCondition("IsVinyl", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCheckBool = Not oWinInfo.CF_IsVinyl
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                        oWinInfo.CF_IsSwingingDoorTransom = CBool(CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCheckBool = oWinInfo.CF_IsSwingingDoorTransom
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsVistaLuxe Then
                        oWinInfo.CF_IsVistaLuxe = CBool(CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCheckBool = Not oWinInfo.CF_IsVistaLuxe
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_CsmtProfileDoorTransom Then
                        oWinInfo.CF_CsmtProfileDoorTransom = CBool(CustomCondition("CsmtProfileDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_CsmtProfileDoorTransom = False
                    End If
                    bCheckBool = Not oWinInfo.CF_CsmtProfileDoorTransom
                End If
            End If

            If bCheckBool Then
                ' The charge is computed from the unit price mod and stored under its own
                ' "Non-Standard Size" key. Unlike the formula rule, it is not added to the base
                ' price here.
                dUnitPriceModSubUnitPrice = CSng(CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(oWinPriceMod, Me.m_iPriceBookID)))
                dChangeValue = dUnitPriceModSubUnitPrice
                oWinPriceMod.SetPriceModValue("Non-Standard Size", dUnitPriceModSubUnitPrice)
                AddPricingHistory("Non-Standard Size", dUnitPriceModSubUnitPrice, iWinCtr, -1, CType(-1, SubUnitTypes), -1, "=", 85888, dChangeValue, False)
            End If


            ' Formula rule. Every alternative needs non-vinyl, not VistaLuxe and
            ' CsmtProfileDoorTransom. The three alternatives are a rectangular non-Oversized
            ' swinging-door transom, a rectangular non-Oversized sliding-door transom, or a
            ' swinging-door transom that needs the standard radius add. None of them tests custom
            ' sizing.
            bCheckBool = oWinInfo.iShape = WindowTypes.kRectangle AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
            ' Example: a non-vinyl rectangular swinging-door transom with sizing 2, not Oversized
            ' and not VistaLuxe, with CsmtProfileDoorTransom true, fails the flat charge only at
            ' its last step. This alternative then passes on the four cached answers without a new
            ' call.
            If bCheckBool Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CBool(CustomCondition("IsVinyl", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bCheckBool = Not oWinInfo.CF_IsVinyl
            End If
            If bCheckBool Then
                If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                    oWinInfo.CF_IsSwingingDoorTransom = CBool(CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                bCheckBool = oWinInfo.CF_IsSwingingDoorTransom
            End If
            If bCheckBool Then
                If oWinInfo.CFNotSet_IsVistaLuxe Then
                    oWinInfo.CF_IsVistaLuxe = CBool(CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsVistaLuxe = False
                End If
                bCheckBool = Not oWinInfo.CF_IsVistaLuxe
            End If
            If bCheckBool Then
                If oWinInfo.CFNotSet_CsmtProfileDoorTransom Then
                    oWinInfo.CF_CsmtProfileDoorTransom = CBool(CustomCondition("CsmtProfileDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_CsmtProfileDoorTransom = False
                End If
                bCheckBool = oWinInfo.CF_CsmtProfileDoorTransom
            End If

            ' If the first alternative failed because the unit is not a swinging-door transom,
            ' this one tries the sliding-door transom with the same other terms. A vinyl or
            ' VistaLuxe answer cached earlier fails it again without a call.
            If Not bCheckBool Then 'Or Condition
                bCheckBool = oWinInfo.iShape = WindowTypes.kRectangle AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CBool(CustomCondition("IsVinyl", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCheckBool = Not oWinInfo.CF_IsVinyl
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                        oWinInfo.CF_IsSlidingDoorTransom = CBool(CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCheckBool = oWinInfo.CF_IsSlidingDoorTransom
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsVistaLuxe Then
                        oWinInfo.CF_IsVistaLuxe = CBool(CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCheckBool = Not oWinInfo.CF_IsVistaLuxe
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_CsmtProfileDoorTransom Then
                        oWinInfo.CF_CsmtProfileDoorTransom = CBool(CustomCondition("CsmtProfileDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_CsmtProfileDoorTransom = False
                    End If
                    bCheckBool = oWinInfo.CF_CsmtProfileDoorTransom
                End If
            End If

            ' Unlike the two alternatives above, this one has no shape or Oversized test;
            ' NeedStdRadiusAdd takes their place.
            If Not bCheckBool Then 'Or Condition
                ' With no opening field test, this alternative is the only one open to a
                ' non-rectangular or Oversized unit, and it asks IsVinyl if no earlier rule has.
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CBool(CustomCondition("IsVinyl", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                bCheckBool = Not oWinInfo.CF_IsVinyl
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                        oWinInfo.CF_IsSwingingDoorTransom = CBool(CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCheckBool = oWinInfo.CF_IsSwingingDoorTransom
                End If
                If bCheckBool Then
                    ' NeedStdRadiusAdd is asked only here, and only for a non-vinyl swinging-door
                    ' transom.
                    If oWinInfo.CFNotSet_NeedStdRadiusAdd Then
                        oWinInfo.CF_NeedStdRadiusAdd = CBool(CustomCondition("NeedStdRadiusAdd", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_NeedStdRadiusAdd = False
                    End If
                    bCheckBool = oWinInfo.CF_NeedStdRadiusAdd
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsVistaLuxe Then
                        oWinInfo.CF_IsVistaLuxe = CBool(CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    bCheckBool = Not oWinInfo.CF_IsVistaLuxe
                End If
                If bCheckBool Then
                    If oWinInfo.CFNotSet_CsmtProfileDoorTransom Then
                        oWinInfo.CF_CsmtProfileDoorTransom = CBool(CustomCondition("CsmtProfileDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_CsmtProfileDoorTransom = False
                    End If
                    bCheckBool = oWinInfo.CF_CsmtProfileDoorTransom
                End If
            End If

            If bCheckBool Then
                ' The formula amount is computed from the unit price mod and converted to Single
                ' before the base price is read.
                dUnitPriceModSubUnitPrice = CSng(CustomValue("ReturnNonStandardSizeChargeByFormula", New CustomPricingValueParam(oWinPriceMod, Me.m_iPriceBookID)))
                dChangeValue = dUnitPriceModSubUnitPrice
                ' The formula amount is added to the current base price. The history stores the
                ' new total with "+" and the added amount as the change. Example: a base of 500
                ' plus a formula amount of 40 stores 540 with a change of 40.
                dUnitPriceModSubUnitPrice = dUnitPriceModSubUnitPrice + oWinPriceMod.GetPriceModValue("Base Price")
                oWinPriceMod.SetPriceModValue("Base Price", dUnitPriceModSubUnitPrice)
                ' The logged value is the new base price, which the multiplier blocks below read
                ' back and scale.
                AddPricingHistory("Base Price", dUnitPriceModSubUnitPrice, iWinCtr, -1, CType(-1, SubUnitTypes), -1, "+", 85889, dChangeValue, False)
            End If


            ' Series 32 with custom sizing 2, 3 or 4 on a sliding-door transom. This runs after
            ' the formula addition, so the multiplier scales a base price that may already include
            ' the formula amount.
            bCheckBool = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2
            ' IsSlidingDoorTransom is asked only for series 32 with sizing 2, 3 or 4, and it may
            ' already be cached by the formula rule's second alternative.
            If bCheckBool Then
                If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                    oWinInfo.CF_IsSlidingDoorTransom = CBool(CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                End If
                bCheckBool = oWinInfo.CF_IsSlidingDoorTransom
            End If

            ' Sizing holds one value, so if the sizing-2 alternative got past its opening test and
            ' the unit is not a sliding-door transom, this alternative and the next one fail at
            ' their field tests.
            If Not bCheckBool Then 'Or Condition
                bCheckBool = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                        oWinInfo.CF_IsSlidingDoorTransom = CBool(CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCheckBool = oWinInfo.CF_IsSlidingDoorTransom
                End If
            End If

            If Not bCheckBool Then 'Or Condition
                bCheckBool = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsSlidingDoorTransom Then
                        oWinInfo.CF_IsSlidingDoorTransom = CBool(CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsSlidingDoorTransom = False
                    End If
                    bCheckBool = oWinInfo.CF_IsSlidingDoorTransom
                End If
            End If

            If bCheckBool Then
                ' Only series 32 reaches this block, so the category is always the text "32".
                sCategory = CStr(oWinInfo.iSeriesID)
                sItem = String.Empty
                sAttribute = "Vinyl Non-std door multiplier"
                ' The multiplier is looked up by the series ID as text, with an empty item. The
                ' base price is multiplied by whatever this returns, so a result of 0 sets the
                ' base price to 0.
                dUnitPriceModSubUnitPrice = CType(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sAttribute, "0", sCategory, sItem, Me.m_iPriceBookID)
                dChangeValue = dUnitPriceModSubUnitPrice
                ' Example: a base of 540 with a multiplier of 1.15 gives about 621 before
                ' rounding. The history stores the rounded total with "x" and 1.15 as the change.
                dUnitPriceModSubUnitPrice = dUnitPriceModSubUnitPrice * oWinPriceMod.GetPriceModValue("Base Price")
                ' Rounding is applied after multiplying, to the product only, in the upward
                ' direction.
                dUnitPriceModSubUnitPrice = PKUtilityFunctions.Round(dUnitPriceModSubUnitPrice, 1, RoundingDirections.kUp)
                ' The rounded product becomes the base price that the swinging block below
                ' multiplies again if it also passes.
                oWinPriceMod.SetPriceModValue("Base Price", dUnitPriceModSubUnitPrice)
                ' The sliding block logs its multiplication under its own number, distinct from
                ' the swinging block's, so a doubled multiplier shows as two separate entries.
                AddPricingHistory("Base Price", dUnitPriceModSubUnitPrice, iWinCtr, -1, CType(-1, SubUnitTypes), -1, "x", 85890, dChangeValue, False)
            End If


            ' Same multiplier for swinging-door transoms, applied on top of any price the sliding
            ' block has already changed. If both transom flags are true for one unit, the
            ' multiplier is applied twice.
            bCheckBool = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2
            ' The swinging-door answer is reused if the flat charge or formula rule already asked
            ' it. Otherwise it is asked here, only for series 32 with sizing 2, 3 or 4.
            If bCheckBool Then
                If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                    oWinInfo.CF_IsSwingingDoorTransom = CBool(CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                    oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                End If
                bCheckBool = oWinInfo.CF_IsSwingingDoorTransom
            End If

            If Not bCheckBool Then 'Or Condition
                bCheckBool = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                        oWinInfo.CF_IsSwingingDoorTransom = CBool(CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCheckBool = oWinInfo.CF_IsSwingingDoorTransom
                End If
            End If

            If Not bCheckBool Then 'Or Condition
                bCheckBool = oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4
                If bCheckBool Then
                    If oWinInfo.CFNotSet_IsSwingingDoorTransom Then
                        oWinInfo.CF_IsSwingingDoorTransom = CBool(CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oWinPriceMod, Me.m_iPriceBookID)))
                        oWinInfo.CFNotSet_IsSwingingDoorTransom = False
                    End If
                    bCheckBool = oWinInfo.CF_IsSwingingDoorTransom
                End If
            End If

            If bCheckBool Then
                sCategory = CStr(oWinInfo.iSeriesID)
                sItem = String.Empty
                sAttribute = "Vinyl Non-std door multiplier"
                ' The lookup uses the same attribute, category and price book as the sliding
                ' block. Example: if both return 1.15 and both blocks pass, 540 becomes about 621
                ' after the first block, and that rounded value times 1.15 gives about 714 before
                ' the second rounding.
                dUnitPriceModSubUnitPrice = CType(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sAttribute, "0", sCategory, sItem, Me.m_iPriceBookID)
                dChangeValue = dUnitPriceModSubUnitPrice
                dUnitPriceModSubUnitPrice = dUnitPriceModSubUnitPrice * oWinPriceMod.GetPriceModValue("Base Price")
                ' Rounding is applied to each block's product on its own, so a doubled multiplier
                ' is rounded twice rather than once on the combined factor.
                dUnitPriceModSubUnitPrice = PKUtilityFunctions.Round(dUnitPriceModSubUnitPrice, 1, RoundingDirections.kUp)
                ' This is the last base price write for the unit in this method, so the value
                ' written here is what the unit leaves with.
                oWinPriceMod.SetPriceModValue("Base Price", dUnitPriceModSubUnitPrice)
                AddPricingHistory("Base Price", dUnitPriceModSubUnitPrice, iWinCtr, -1, CType(-1, SubUnitTypes), -1, "x", 85891, dChangeValue, False)
            End If

        Next

    End Sub



End Class
