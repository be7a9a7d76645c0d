' Computes per-window price modifiers by walking each window index below iWindowCount and updating
' that window's PriceModContainer from m_lUnitPriceMods. For each window it checks long chains of
' answer tests and custom conditions. Each custom condition result is cached on the window info so
' later checks reuse it. It then applies a Non-Standard Size charge and builds the "Temp Base
' Price w\ Beige add for Vinyl SP" value in five ordered steps: seed from Base Price, add a beige
' lookup, add a dimensional deduct, multiply and round, then take the deduct back out. Every
' applied step is logged through AddPricingHistory with its operator and the step's own amount.
Imports System.Reflection
Imports System.Linq
Imports WeltaRia.PrimaryKey

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

#Region " Side Hung "

#Region " PB 7 "

#Region " ORIGINAL PRICING MODULE VERSION FROM INTERFACE CODE"


#Region " System "
#Region " Vars "

#Region " Structs "

#Region " WrapSystem "
#Region " Structs "

#End Region

#Region " Funcs "

#End Region

#End Region

#End Region

#Region " Funcs "
#Region " Misc "

#End Region

#End Region

#End Region
#End Region

#End Region

    ''' <summary>
    ''' Loops over windows 0 to iWindowCount - 1, so m_lUnitPriceMods, lWinInfos and lGaInfos must
    ''' each hold at least that many entries or the indexing throws. An iWindowCount of zero or less
    ''' skips the loop and changes nothing. Results go into the price-mod containers, the CF_ cache
    ''' fields on the window infos and the pricing history; nothing is returned.
    ''' </summary>
    <JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S64(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos As WindowSetInfo_PB7(), ByVal lMullInfos As MullInfo_PB7(), ByVal lWinInfos As WindowInfo_PB7(), ByVal lGaInfos As GrilleAppInfo_PB7(), ByVal lGlassInfos As GlassInfo_PB7()(), ByVal lSlabInfos As SlabInfo_PB7()(), ByVal lWoodPanelInfos As WoodPanelInfo_PB7()())
        ' fPriceValue carries the value stored back into the container, while fModValue keeps just
        ' the amount this step contributed (a charge, an add, a multiplier or a deduct), so the
        ' history entry can show both the new total and the operand.
        Dim fModValue, fPriceValue As Single
        Dim oGaInfo As GrilleAppInfo_PB7
        ' These are filled just before each LookupPricingAttr call and are set again for each
        ' lookup rather than carried between sections.
        Dim sLookupKey1, sLookupKey2, sAttrName As String
        ' Rebuilt from scratch at the start of each pricing section, then narrowed by And-style
        ' steps and retried through Or-style fallback branches; a section applies only when it
        ' ends True.
        Dim bCondition As Boolean
        Dim oPriceMod As PriceModContainer
        Dim oWinInfo As WindowInfo_PB7
        ' Assigned only when a window set containing the current window is found and never reset
        ' inside the loop, so a window that belongs to no set keeps the previous window's match,
        ' or Nothing on the first window.
        Dim oWsInfo As WindowSetInfo_PB7 = Nothing
        Dim iWindow, iWindowset As Integer

        ' The loop index also serves as the window argument of every history entry written below.
        For iWindow = 0 To iWindowCount - 1
            ' Every section below reads and writes this same container for the window, so values
            ' set by an earlier section (Base Price, Non-Standard Size, the temp value) are what
            ' later sections see.
            oPriceMod = m_lUnitPriceMods(iWindow)
            oWinInfo = lWinInfos(iWindow)
            oGaInfo = lGaInfos(iWindow)
            ' Linear scan for the first window set whose Windows collection contains this window;
            ' Exit For stops at that first match, so if a window appeared in two sets the lower
            ' index wins.
            For iWindowset = 0 To iWindowsetCount - 1
                If lWsInfos(iWindowset).windowSet.Windows.Contains(oWinInfo.oWindow) Then
                    oWsInfo = lWsInfos(iWindowset)
                    Exit For
                End If
            Next

            ' Non-Standard Size
            bCondition = (oWinInfo.QV35_Unit_ModelAnswer <> "Match Magnum Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
            ' Together with the line above, the first Non-Standard Size branch has three
            ' requirements. The unit model question must be visible, its answer must be neither
            ' "Match Magnum Profile" nor "Match Majesta Profile", and the nominal size answer must
            ' not be "Oversized".
            bCondition = (bCondition AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Match Majesta Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
            bCondition = (bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Every custom condition below follows this pattern. While a CFNotSet_ flag is still
            ' True, CustomCondition is called once, its result is stored in the matching CF_ field
            ' and the flag is cleared; later checks on the same window info read the stored value.
            ' A condition is reached only while bCondition is still True, so a window that fails
            ' earlier may never have a given flag evaluated.
            If bCondition Then
                If oWinInfo.CFNotSet_IsVinyl Then
                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                End If
                ' Vinyl units are excluded from this charge, so the cached result is inverted.
                bCondition = Not oWinInfo.CF_IsVinyl
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsDoubleSingleHungTransom Then
                    oWinInfo.CF_IsDoubleSingleHungTransom = CustomCondition("IsDoubleSingleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsDoubleSingleHungTransom = False
                End If
                ' After the vinyl test the unit must be a double single-hung transom; this result
                ' is used directly, not inverted.
                bCondition = oWinInfo.CF_IsDoubleSingleHungTransom
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsCustomSizeUnit Then
                    oWinInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsCustomSizeUnit = False
                End If
                ' The custom-size condition must hold as well.
                bCondition = oWinInfo.CF_IsCustomSizeUnit
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsSpecialRadius Then
                    oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialRadius = False
                End If
                ' Special-radius units are excluded, so the cached result is inverted.
                bCondition = Not oWinInfo.CF_IsSpecialRadius
            End If
            If bCondition Then
                If oWinInfo.CFNotSet_IsSpecialGeo Then
                    oWinInfo.CF_IsSpecialGeo = CustomCondition("IsSpecialGeo", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSpecialGeo = False
                End If
                ' Special-geometry units are excluded in the same inverted way.
                bCondition = Not oWinInfo.CF_IsSpecialGeo
            End If
            ' The first branch ends on IsSubUnitIncludedUnit. The two fallback branches repeat the
            ' same checks and differ only here, using IsSubUnitIncludedFrame and then
            ' IsSubUnitIncludedSash. The charge therefore applies when the common checks pass
            ' together with any one of the three sub-unit conditions.
            If bCondition Then
                If oWinInfo.CFNotSet_IsSubUnitIncludedUnit Then
                    oWinInfo.CF_IsSubUnitIncludedUnit = CustomCondition("IsSubUnitIncludedUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSubUnitIncludedUnit = False
                End If
                bCondition = oWinInfo.CF_IsSubUnitIncludedUnit
            End If
            ' Second branch, tried only if the first ended False. Its two profile comparisons run
            ' in the other order, which gives the same result. Its shared conditions come from the
            ' CF_ cache where the first branch already set them, so with the same answers it can
            ' differ from the first branch only through IsSubUnitIncludedFrame.
            If Not bCondition Then
                bCondition = (oWinInfo.QV35_Unit_ModelAnswer <> "Match Majesta Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                bCondition = (bCondition AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Match Magnum Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                bCondition = (bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bCondition Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsDoubleSingleHungTransom Then
                        oWinInfo.CF_IsDoubleSingleHungTransom = CustomCondition("IsDoubleSingleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleSingleHungTransom = False
                    End If
                    bCondition = oWinInfo.CF_IsDoubleSingleHungTransom
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCustomSizeUnit Then
                        oWinInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCondition = oWinInfo.CF_IsCustomSizeUnit
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCondition = Not oWinInfo.CF_IsSpecialRadius
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSpecialGeo Then
                        oWinInfo.CF_IsSpecialGeo = CustomCondition("IsSpecialGeo", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialGeo = False
                    End If
                    bCondition = Not oWinInfo.CF_IsSpecialGeo
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedFrame Then
                        oWinInfo.CF_IsSubUnitIncludedFrame = CustomCondition("IsSubUnitIncludedFrame", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedFrame = False
                    End If
                    bCondition = oWinInfo.CF_IsSubUnitIncludedFrame
                End If
            End If
            ' Third branch, reached only when neither earlier branch passed; it uses the same
            ' prefix again and ends on IsSubUnitIncludedSash.
            If Not bCondition Then
                bCondition = (oWinInfo.QV35_Unit_ModelAnswer <> "Match Magnum Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                bCondition = (bCondition AndAlso oWinInfo.QV35_Unit_ModelAnswer <> "Match Majesta Profile" AndAlso IsVisible(oWinInfo.Q35_Unit_Model))
                bCondition = (bCondition AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                If bCondition Then
                    If oWinInfo.CFNotSet_IsVinyl Then
                        oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    bCondition = Not oWinInfo.CF_IsVinyl
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsDoubleSingleHungTransom Then
                        oWinInfo.CF_IsDoubleSingleHungTransom = CustomCondition("IsDoubleSingleHungTransom", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsDoubleSingleHungTransom = False
                    End If
                    bCondition = oWinInfo.CF_IsDoubleSingleHungTransom
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsCustomSizeUnit Then
                        oWinInfo.CF_IsCustomSizeUnit = CustomCondition("IsCustomSizeUnit", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsCustomSizeUnit = False
                    End If
                    bCondition = oWinInfo.CF_IsCustomSizeUnit
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSpecialRadius Then
                        oWinInfo.CF_IsSpecialRadius = CustomCondition("IsSpecialRadius", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialRadius = False
                    End If
                    bCondition = Not oWinInfo.CF_IsSpecialRadius
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSpecialGeo Then
                        oWinInfo.CF_IsSpecialGeo = CustomCondition("IsSpecialGeo", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSpecialGeo = False
                    End If
                    bCondition = Not oWinInfo.CF_IsSpecialGeo
                End If
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSubUnitIncludedSash Then
                        oWinInfo.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bCondition = oWinInfo.CF_IsSubUnitIncludedSash
                End If
            End If
            If bCondition Then
                ' The charge comes from the custom value named "ReturnNonStandardSizeCharge" and
                ' is added on top of whatever Non-Standard Size already holds rather than
                ' replacing it. Example: an existing 10 and a returned charge of 25 store 35, and
                ' the history records 35 with an operand of 25 under "+".
                fPriceValue = CustomValue("ReturnNonStandardSizeCharge", New CustomPricingValueParam(oPriceMod, m_iPriceBookID))
                fModValue = fPriceValue
                fPriceValue += oPriceMod.GetPriceModValue("Non-Standard Size")
                oPriceMod.SetPriceModValue("Non-Standard Size", fPriceValue)
                ' The number after the operator symbol is a fixed value passed unchanged for this
                ' step, and each later step passes its own. The final Boolean is False here and
                ' True for every temp base price step below.
                AddPricingHistory("Non-Standard Size", fPriceValue, iWindow, -1, SubUnitTypes.None, -1, "+", 85887, fModValue, False)
            End If

            ' Temp Base Price w\ Beige add for Vinyl SP = Base Price
            bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' This is the first of nine alternatives for the seed condition: series 32, custom
            ' sizing 2, nominal size not "Oversized", and a visible exterior color answer of
            ' "Beige". Each alternative must also pass IsSlidingDoor. The following blocks cover
            ' sizing 3 and 4 with Beige, then sizing 2 to 4 with glass "Insulated", then sizing 2
            ' to 4 with glass "No Glass". The first alternative that passes skips the rest.
            bCondition = (bCondition AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor))
            If bCondition Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                ' IsSlidingDoor is asked only after the series, sizing, size and answer checks
                ' pass. Its cached result then serves all nine alternatives and every later
                ' section for this window.
                bCondition = oWinInfo.CF_IsSlidingDoor
            End If
            ' Reached only if the previous alternative failed. A custom sizing other than 2, 3 or
            ' 4 fails all nine alternatives and leaves the temp value untouched for this window.
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Third Beige alternative, for custom sizing 4; its other checks match the two before
            ' it.
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Glass alternatives start here, so a window whose visible glass answer is "Insulated"
            ' or "No Glass" is seeded even when its exterior color is not Beige.
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' The No Glass alternatives follow the Insulated ones and change only the glass answer
            ' string; the glass question must still be visible.
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Seeds the temp value by copying Base Price with "=", overwriting any earlier temp
            ' value. This must run before the add, deduct and multiplier sections, which all read
            ' the temp value. The multiplier section uses exactly these nine alternatives, so
            ' every seeded window is later multiplied.
            If bCondition Then
                fPriceValue = oPriceMod.GetPriceModValue("Base Price")
                fModValue = fPriceValue
                oPriceMod.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue)
                ' With "=" both the stored value and the operand are the base price.
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue, iWindow, -1, SubUnitTypes.None, -1, "=", 85913, fModValue, True)
            End If

            ' Beige add
            bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' The Beige add uses only the three Beige alternatives (custom sizing 2, 3 or 4 with a
            ' sliding door), so windows that qualified only through the glass answer skip this
            ' add.
            bCondition = (bCondition AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor))
            If bCondition Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCondition = oWinInfo.CF_IsSlidingDoor
            End If
            ' The sizing 3 and 4 Beige alternatives are tried only if the sizing-2 test failed.
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' The lookup is keyed by the nominal size answer with an empty second key, and "0" is
            ' passed as given. DirectCast throws InvalidCastException if this instance is not a
            ' VSAPKLibrary.
            If bCondition Then
                sLookupKey1 = oWinInfo.QV17_Unit_NominalSizeAnswer
                sLookupKey2 = String.Empty
                sAttrName = "Beige Vinyl Add - Latitude SP"
                fPriceValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sAttrName, "0", sLookupKey1, sLookupKey2, m_iPriceBookID)
                fModValue = fPriceValue
                ' Adds the looked-up amount to the seeded value. Example: a seeded 500 and a
                ' lookup of 40 store 540 with operand 40.
                fPriceValue += oPriceMod.GetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP")
                oPriceMod.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue)
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue, iWindow, -1, SubUnitTypes.None, -1, "+", 85914, fModValue, True)
            End If

            ' Insulated deduct added before the multiplier
            bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' The deduct-before-multiplier condition requires series 32, custom sizing 2 to 4, a
            ' size other than "Oversized", a sliding door, and a glass answer of "Insulated" or
            ' "No Glass". The No Glass alternatives start further down, so both glass answers
            ' receive this add.
            bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
            If bCondition Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCondition = oWinInfo.CF_IsSlidingDoor
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            ' Because these No Glass alternatives are included, No Glass windows get the deduct
            ' added here and taken back by the separate No Glass section at the end.
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If bCondition Then
                ' Looks up the "LatitudeSPInsDeduct" table on the containing unit's dimensions,
                ' rounding width first. The returned value is added as is, so its sign decides
                ' whether the temp value rises or falls. The same lookup is made again after the
                ' multiplier to take this amount back out.
                fPriceValue = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit, False, Data.RoundFirst.Width, "LatitudeSPInsDeduct", 0)
                fModValue = fPriceValue
                fPriceValue += oPriceMod.GetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP")
                ' Writes the adjusted temp value back and logs the add with "+".
                oPriceMod.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue)
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue, iWindow, -1, SubUnitTypes.None, -1, "+", 85915, fModValue, True)
            End If

            ' Non-std door multiplier
            bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' The multiplier condition repeats all nine seed alternatives, so any window whose
            ' temp value was seeded is multiplied here.
            bCondition = (bCondition AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor))
            If bCondition Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCondition = oWinInfo.CF_IsSlidingDoor
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If bCondition Then
                ' The multiplier is looked up by series ID as text, which is "32" for any window
                ' reaching this point because every alternative requires series 32.
                sLookupKey1 = CStr(oWinInfo.iSeriesID)
                sLookupKey2 = String.Empty
                sAttrName = "Vinyl Non-std door multiplier"
                fPriceValue = DirectCast(Me, VSAPKLibrary).DataAccess.LookupPricingAttr(sAttrName, "0", sLookupKey1, sLookupKey2, m_iPriceBookID)
                fModValue = fPriceValue
                ' Applies the multiplier to the accumulated temp value and then rounds it through
                ' Round with 1 and RoundingDirections.Up. fModValue keeps the raw multiplier, so
                ' the history shows the factor rather than the product.
                fPriceValue *= oPriceMod.GetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP")
                fPriceValue = Round(fPriceValue, 1, RoundingDirections.Up)
                ' The rounded product replaces the temp value and is logged with "x".
                oPriceMod.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue)
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue, iWindow, -1, SubUnitTypes.None, -1, "x", 85916, fModValue, True)
            End If

            ' Insulated deduct removed after the multiplier
            bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Takes the deduct back out for Insulated glass only; No Glass windows are handled by
            ' the next section with the same lookup.
            bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
            If bCondition Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCondition = oWinInfo.CF_IsSlidingDoor
            End If
            If Not bCondition Then
                ' These are the Insulated alternatives for sizing 3 and 4, so a window without
                ' Insulated glass fails all three and skips this takeback.
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If bCondition Then
                fPriceValue = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit, False, Data.RoundFirst.Width, "LatitudeSPInsDeduct", 0)
                fModValue = fPriceValue
                ' Subtracts a freshly looked-up deduct from the multiplied value, so the deduct
                ' changes what the multiplier scales but its scaled copy is not kept. Example with
                ' Beige and Insulated: base 500, beige 40, deduct 30 and multiplier 1.2 give (500
                ' + 40 + 30) times 1.2 = 684, then 684 - 30 = 654.
                fPriceValue = oPriceMod.GetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP") - fPriceValue
                oPriceMod.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue)
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue, iWindow, -1, SubUnitTypes.None, -1, "-", 85918, fModValue, True)
            End If

            ' No Glass deduct removed after the multiplier
            bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 2 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
            ' Same takeback for No Glass windows. The glass answer cannot be both "Insulated" and
            ' "No Glass", so a window gets at most one of the two takebacks.
            bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
            If bCondition Then
                If oWinInfo.CFNotSet_IsSlidingDoor Then
                    oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                    oWinInfo.CFNotSet_IsSlidingDoor = False
                End If
                bCondition = oWinInfo.CF_IsSlidingDoor
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 3 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If Not bCondition Then
                bCondition = (oWinInfo.iSeriesID = 32 AndAlso oWinInfo.iCustomSizing = 4 AndAlso oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized")
                bCondition = (bCondition AndAlso oWinInfo.QV23_Glass_GlassAnswer = "No Glass" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass))
                If bCondition Then
                    If oWinInfo.CFNotSet_IsSlidingDoor Then
                        oWinInfo.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(oPriceMod, m_iPriceBookID))
                        oWinInfo.CFNotSet_IsSlidingDoor = False
                    End If
                    bCondition = oWinInfo.CF_IsSlidingDoor
                End If
            End If
            If bCondition Then
                ' Repeats the "LatitudeSPInsDeduct" lookup with the same arguments as the earlier
                ' add and subtracts the result, logged with "-" and its own fixed number.
                fPriceValue = DimensionalLookup(oPriceMod.ContainingUnit, Nothing, DimensionSets.Unit, False, Data.RoundFirst.Width, "LatitudeSPInsDeduct", 0)
                fModValue = fPriceValue
                fPriceValue = oPriceMod.GetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP") - fPriceValue
                oPriceMod.SetPriceModValue("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue)
                AddPricingHistory("Temp Base Price w\ Beige add for Vinyl SP", fPriceValue, iWindow, -1, SubUnitTypes.None, -1, "-", 85919, fModValue, True)
            End If
        Next
    End Sub

#End Region

#End Region
End Class
