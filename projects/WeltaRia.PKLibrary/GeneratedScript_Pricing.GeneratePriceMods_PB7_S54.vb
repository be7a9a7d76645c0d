' Adjusts each window's "Base Price" price mod for price book 7 by walking nested eligibility
' checks and applying a fixed series of deducts, adders and one multiplier. For each index, the
' window's PriceModContainer from m_lUnitPriceMods is paired by position with its WindowInfo_PB7,
' its window set is searched for, and then independent rule blocks run in source order. Each block
' reads the Base Price left by the blocks before it, so the order of the blocks changes the
' result. Product conditions come from CustomCondition and are cached on the WindowInfo_PB7
' through paired CF_ and CFNotSet_ fields, so a condition is computed at most once per window
' object and is shared with any other code that reads those fields. Amounts come from CustomValue,
' DataAccess.LookupPricingAttr or DimensionalLookup, and each SetPriceModValue is followed by an
' AddPricingHistory entry that records the new total, an operator and the amount applied.
Option Explicit On
Imports WeltaRia.Data
Imports WeltaRia.Exceptions
Imports WeltaRia.AVSAWrapping


Partial Public Class GeneratedScript_Pricing
  Inherits NonCS_Pricing

#Region "PriceMods for PriceBook 7 for Scripts for MullInput 54"
  ''' <summary>
  ''' iWindowCount drives the outer loop, and the same index reads m_lUnitPriceMods, lWinInfos and
  ''' lGaInfos, so each of those must hold at least iWindowCount entries or the loop throws
  ''' IndexOutOfRangeException. iWindowsetCount bounds the search of lWsInfos in the same way. A
  ''' count of zero skips all pricing work and leaves every container unchanged.
  ''' </summary>
  <JitInPKCaching()> Private Sub GeneratePriceMods_PB7_S54(ByVal iWindowCount As Integer _
       , ByVal iMullCount As Integer _
       , ByVal iWindowsetCount As Integer _
       , ByVal oWrap As AVSAWrapping _
       , ByVal wrapProps As WrapInfo_PB7 _
       , ByVal lWsInfos() As WindowSetInfo_PB7 _
       , ByVal lMullInfos() As MullInfo_PB7 _
       , ByVal lWinInfos() As WindowInfo_PB7 _
       , ByVal lGaInfos() As GrilleAppInfo_PB7 _
       , ByVal lGlassInfos()() As GlassInfo_PB7 _
       , ByVal lSlabInfos()() As SlabInfo_PB7 _
       , ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7 _
           )

    ' This method creates the priceMods for the windows
    ' Based on: Script 54 | Windows Simulation | Price, Option Value Script

    Dim dPriceModValue As Single
    ' Holds the amount applied by the current step, kept apart from dPriceModValue, which becomes
    ' the new total. Both are Single, so every sum and product here is computed in single
    ' precision.
    Dim dAddedAmount As Single

    ' Set to Nothing only once, before the loop starts. The search below overwrites it only when
    ' it finds a matching set, so a window that belongs to no set keeps whatever set an earlier
    ' window matched.
    Dim oWinSetInfo As WindowSetInfo_PB7 = Nothing
    Dim oGrilleAppInfo As GrilleAppInfo_PB7
    ' Holds the current unit's named price mods. Every adjustment below reads and writes its "Base
    ' Price" entry, and its ContainingUnit is the unit passed to DimensionalLookup.
    Dim oAVSAWPMC As PriceModContainer
    Dim oWinInfo As WindowInfo_PB7
    '============

    For iIdx As Int32 = 0 To iWindowCount - 1
      ' Containers, window infos and grille infos line up by position. Index iIdx must refer to
      ' the same unit in all three arrays, or the wrong unit's price gets adjusted.
      oAVSAWPMC = Me.m_lUnitPriceMods(iIdx)
      oWinInfo = lWinInfos(iIdx)
      oGrilleAppInfo = lGaInfos(iIdx)

      'Find this windows windowset
      For intX As Int32 = 0 To iWindowsetCount - 1
        ' Matches by the window object itself. Exit For keeps the first set that contains the
        ' window, so if a window appears in two sets, the lower index wins.
        If lWsInfos(intX).windowSet.Windows.Contains(oWinInfo.oWindow) Then
          oWinSetInfo = lWsInfos(intX)
          Exit For
        End If
      Next intX

      'Script 1304 | Product Type
      'Script Type | Custom Condition - IsCasementProduct
      If oWinInfo.CFNotSet_IsCasementProduct Then

        ' This is the caching pattern used for every condition in the method. While the CFNotSet_
        ' flag is True, CustomCondition is called with this container and the price book ID and
        ' its result is stored. After that, every later check in this method, and any other code
        ' sharing this WindowInfo_PB7, reuses the stored value even if Base Price has changed
        ' since.
        oWinInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
        ' The flag is cleared only after the assignment succeeds. If CustomCondition throws, the
        ' condition therefore stays unevaluated rather than being cached as False.
        oWinInfo.CFNotSet_IsCasementProduct = False
      End If
      ' First block: casement product, complete unit, not oversized, not special geometry, not
      ' standard round top, standard vinyl segment head, vinyl, and not IsVistaLuxe. Only when all
      ' of these hold are the two CustomValue deducts below applied.
      If oWinInfo.CF_IsCasementProduct Then


        'Script 1310 | Model, Script
        'condition | IsCompleteUnit
        If oWinInfo.CFNotSet_IsCompleteUnit Then

          oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
          oWinInfo.CFNotSet_IsCompleteUnit = False
        End If
        If oWinInfo.CF_IsCompleteUnit Then

          'Script 2144 | Nominal Size Answer
          'Condition | NOT/IsOversized
          If oWinInfo.CFNotSet_IsOversized Then

            ' This is the IsOversized custom condition. The later blocks test the nominal size
            ' answer text against "Oversized" directly, and the two checks need not agree.
            oWinInfo.CF_IsOversized = CustomCondition("IsOversized", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
            oWinInfo.CFNotSet_IsOversized = False

          End If
          If Not (oWinInfo.CF_IsOversized) Then

            '2788 | Geometry Stat
            'Custom Condition IsSpecialGeoStat; NOT
            If oWinInfo.CFNotSet_IsSpecialGeoStat Then

              oWinInfo.CF_IsSpecialGeoStat = CustomCondition("IsSpecialGeoStat", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
              oWinInfo.CFNotSet_IsSpecialGeoStat = False
            End If
            If Not (oWinInfo.CF_IsSpecialGeoStat) Then

              ' Custom Condition - IsStandardRoundTop; NOT
              If oWinInfo.CFNotSet_IsStandardRoundTop Then

                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
              End If
              If Not (oWinInfo.CF_IsStandardRoundTop) Then

                'Custom Condition - IsStandardVinylSegHead
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then

                  oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                  oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                If oWinInfo.CF_IsStandardVinylSegHead Then

                  'Custom Condition - IsVinyl
                  If oWinInfo.CFNotSet_IsVinyl Then

                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                  End If
                  If oWinInfo.CF_IsVinyl Then

                    'Custom Condition - IsVistaLuxe; NOT
                    If oWinInfo.CFNotSet_IsVistaLuxe Then

                      oWinInfo.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                      oWinInfo.CFNotSet_IsVistaLuxe = False
                    End If
                    ' This is the last gate of the first block. Reaching it requires every
                    ' enclosing condition to have passed for this window.
                    If Not (oWinInfo.CF_IsVistaLuxe) Then

                      ' Extra stat screen and hardware deducts
                      ' PriceMod Name = Base Price

                      dPriceModValue = CustomValue("ReturnExtraStatScreenDeduct", New CustomPricingValueParam(oAVSAWPMC, Me.m_iPriceBookID))
                      ' CustomValue is expected to return the deduct as a positive number.
                      ' Negating it lets the step be written as an addition, so a screen deduct of
                      ' 20 becomes -20.
                      dPriceModValue = dPriceModValue * -1
                      ' The history amount is therefore negative, paired with operator "+". The
                      ' insulated glass deducts further down record a positive amount with "-"
                      ' instead.
                      dAddedAmount = dPriceModValue
                      ' Worked example: with Base Price 500 and a deduct of 20, the new total is
                      ' -20 + 500 = 480.
                      dPriceModValue = dPriceModValue + oAVSAWPMC.GetPriceModValue("Base Price")
                      oAVSAWPMC.SetPriceModValue("Base Price", dPriceModValue)
                      ' Records the new total (480 in the example), the window index, operator
                      ' "+", the amount -20 and the number 85126. Each adjustment in this method
                      ' passes its own number, from 85126 through 85135.
                      AddPricingHistory("Base Price", dPriceModValue, iIdx, -1, CType(-1, SubUnitTypes), -1, "+", 85126, dAddedAmount, False)

                      ' The hardware deduct reads Base Price after the screen deduct has been
                      ' stored. Continuing the example, a deduct of 15 gives -15 + 480 = 465.
                      dPriceModValue = CustomValue("ReturnExtraStatHrdwDeduct", New CustomPricingValueParam(oAVSAWPMC, Me.m_iPriceBookID))
                      dPriceModValue = dPriceModValue * -1
                      dAddedAmount = dPriceModValue
                      dPriceModValue = dPriceModValue + oAVSAWPMC.GetPriceModValue("Base Price")
                      oAVSAWPMC.SetPriceModValue("Base Price", dPriceModValue)
                      ' Records the second deduct separately, so the history shows two steps
                      ' rather than one combined change.
                      AddPricingHistory("Base Price", dPriceModValue, iIdx, -1, CType(-1, SubUnitTypes), -1, "+", 85127, dAddedAmount, False)


                    End If
                  End If
                End If
              End If
            End If
          End If
        End If
      End If



      'Custom Condition - IsCasementAwningPicture; NOT
      If oWinInfo.CFNotSet_IsCasementAwningPicture Then

        ' Second block: only windows that are neither casement-awning picture nor casement-awning
        ' transom can have the vinyl radius multiplier applied. The result of
        ' IsCasementAwningPicture is reused by the later glass and beige blocks.
        oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
        oWinInfo.CFNotSet_IsCasementAwningPicture = False
      End If
      If Not (oWinInfo.CF_IsCasementAwningPicture) Then
        'Custom Condition - IsCasementAwningTransom; NOT
        If oWinInfo.CFNotSet_IsCasementAwningTransom Then

          oWinInfo.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
          oWinInfo.CFNotSet_IsCasementAwningTransom = False
        End If
        ' From here the gates repeat the first block's casement, complete unit, round top, segment
        ' head and vinyl checks. They skip its oversized, special geometry and IsVistaLuxe checks.
        If Not (oWinInfo.CF_IsCasementAwningTransom) Then

          'Script 1304 | Product Type
          'Script Type | Custom Condition - IsCasementProduct
          If oWinInfo.CFNotSet_IsCasementProduct Then

            oWinInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
            oWinInfo.CFNotSet_IsCasementProduct = False
          End If
          ' By this point the first block has already read this condition for the window, so the
          ' stored value decides this branch.
          If oWinInfo.CF_IsCasementProduct Then

            'Script 1310 | Model, Script
            'condition | IsCompleteUnit
            If oWinInfo.CFNotSet_IsCompleteUnit Then

              oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
              oWinInfo.CFNotSet_IsCompleteUnit = False
            End If

            If oWinInfo.CF_IsCompleteUnit Then

              ' Custom Condition - IsStandardRoundTop; NOT
              If oWinInfo.CFNotSet_IsStandardRoundTop Then

                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
              End If
              If Not (oWinInfo.CF_IsStandardRoundTop) Then

                'Custom Condition - IsStandardVinylSegHead
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then

                  oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                  oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                If oWinInfo.CF_IsStandardVinylSegHead Then

                  'Custom Condition - IsVinyl
                  If oWinInfo.CFNotSet_IsVinyl Then

                    oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsVinyl = False
                  End If
                  If oWinInfo.CF_IsVinyl Then
                    'AddField - Radius multipliers - Vinyl CS
                    ' PriceMod Name = Base Price
                    ' Attribute Name = Radius Multiplier - Vinyl CS
                    ' Default = 0

                    Dim sAttrName As String
                    Dim sQuestionA16 As String
                    Dim sQuestionA2479 As String

                    ' The first lookup key is the pricing lookup answer from question 16. The
                    ' second key is left empty for this attribute.
                    sQuestionA16 = oWinInfo.QV16_Unit_PricingLookupAnswer
                    sQuestionA2479 = String.Empty
                    sAttrName = "Radius Multiplier - Vinyl CS"
                    ' Looks up the multiplier by attribute name, default text "0", both keys and
                    ' the price book. Because the result multiplies the price, a returned 0 would
                    ' set Base Price to 0 rather than leave it unchanged.
                    dPriceModValue = Me.DataAccess.LookupPricingAttr(sAttrName, "0", sQuestionA16, sQuestionA2479, Me.m_iPriceBookID)
                    dAddedAmount = dPriceModValue
                    ' Multiplies the running Base Price, so it also scales the deducts already
                    ' applied. With 465 and a multiplier of 1.1 the result is 511.5; if the
                    ' multiplier came before the deducts, the result would be 500 × 1.1 - 35 =
                    ' 515.
                    dPriceModValue = dPriceModValue * oAVSAWPMC.GetPriceModValue("Base Price")
                    oAVSAWPMC.SetPriceModValue("Base Price", dPriceModValue)
                    ' Uses operator "x" and records the multiplier itself as the amount, not the
                    ' change in price.
                    AddPricingHistory("Base Price", dPriceModValue, iIdx, -1, CType(-1, SubUnitTypes), -1, "x", 85128, dAddedAmount, False)

                  End If
                End If

              End If

            End If

          End If
        End If
      End If

      ' Both parts must hold: the glass answer must be exactly "Insulated" and question 23 must be
      ' visible. A stored "Insulated" answer on a hidden question does not qualify.
      If oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass) Then

        'Custom Condition - IsVinyl
        If oWinInfo.CFNotSet_IsVinyl Then

          oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
          oWinInfo.CFNotSet_IsVinyl = False
        End If
        If oWinInfo.CF_IsVinyl Then

          ' Casement or Awning Picture; NOT
          If oWinInfo.CFNotSet_IsCasementAwningPicture Then

            oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
            oWinInfo.CFNotSet_IsCasementAwningPicture = False
          End If
          ' Requires IsCasementAwningPicture to be False. The next insulated block requires it to
          ' be True, and since both read the same cached value, at most one of the two deducts
          ' applies to a window.
          If Not oWinInfo.CF_IsCasementAwningPicture Then


            If oWinInfo.CFNotSet_IsStandardRoundTop Then

              oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
              oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            ' This block checks IsCasementProduct and the round top and segment head conditions,
            ' but not IsCompleteUnit.
            If Not (oWinInfo.CF_IsStandardRoundTop) Then

              'Script 1304 | Product Type
              'Script Type | Custom Condition - IsCasementProduct
              If oWinInfo.CFNotSet_IsCasementProduct Then

                oWinInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                oWinInfo.CFNotSet_IsCasementProduct = False
              End If
              If oWinInfo.CF_IsCasementProduct Then

                'Custom Condition - IsStandardVinylSegHead
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then

                  oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                  oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                If oWinInfo.CF_IsStandardVinylSegHead Then

                  'LookupValue - Latitude CS Insulated glass price deduct
                  ' PriceMod Name = Base Price
                  ' Dimension Name = LatitudeCSInsDeduct
                  ' Unit of Measure = Multiplier
                  ' Dynamic Mode = None
                  ' Round First = Width
                  ' Default = 0

                  dPriceModValue = Me.DimensionalLookup(oAVSAWPMC.ContainingUnit, Nothing, DimensionSets.Multiplier, False, RoundFirst.Width, "LatitudeCSInsDeduct", 0)
                  ' DimensionalLookup uses the unit's dimensions from the Multiplier dimension
                  ' set, rounds width first, and falls back to 0. That result is kept as a
                  ' positive deduct amount.
                  dAddedAmount = dPriceModValue
                  ' Subtracts from the running total. With Base Price 511.5 and a lookup of 30,
                  ' the new total is 481.5.
                  dPriceModValue = oAVSAWPMC.GetPriceModValue("Base Price") - dPriceModValue
                  oAVSAWPMC.SetPriceModValue("Base Price", dPriceModValue)
                  ' Records operator "-" with the positive amount 30, the reverse of the sign
                  ' convention in the first block.
                  AddPricingHistory("Base Price", dPriceModValue, iIdx, -1, CType(-1, SubUnitTypes), -1, "-", 85129, dAddedAmount, False)


                End If
              End If
            End If
          End If
        End If

      End If


      ' Repeats the insulated and visible test so this block stands on its own. The result does
      ' not depend on whether the previous block changed the price.
      If oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass) Then

        'Custom Condition - IsVinyl
        If oWinInfo.CFNotSet_IsVinyl Then

          oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
          oWinInfo.CFNotSet_IsVinyl = False
        End If
        If oWinInfo.CF_IsVinyl Then

          ' Casement or Awning Picture
          If oWinInfo.CFNotSet_IsCasementAwningPicture Then

            oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
            oWinInfo.CFNotSet_IsCasementAwningPicture = False
          End If
          ' Requires the picture condition to be True, unlike the previous block. It does not
          ' check IsCasementProduct.
          If oWinInfo.CF_IsCasementAwningPicture Then


            If oWinInfo.CFNotSet_IsStandardRoundTop Then

              oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
              oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            If Not (oWinInfo.CF_IsStandardRoundTop) Then

              'Custom Condition - IsStandardVinylSegHead
              If oWinInfo.CFNotSet_IsStandardVinylSegHead Then

                oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardVinylSegHead = False
              End If
              If oWinInfo.CF_IsStandardVinylSegHead Then

                'LookupValue - Latitude CS-AW Picture Insulated Glass Deduct
                ' PriceMod Name = Base Price
                ' Dimension Name = LatitudeCS-AWPictureInsDeduct
                ' Unit Of Measure = Multiplier
                ' Dynamic Mode = None
                ' Round First = Width
                ' Default = 0
                dPriceModValue = Me.DimensionalLookup(oAVSAWPMC.ContainingUnit, Nothing, DimensionSets.Multiplier, False, RoundFirst.Width, "LatitudeCS-AWPictureInsDeduct", 0)
                ' Like the previous deduct, but it uses the picture-specific dimension name and
                ' still rounds width first, with 0 as the default.
                dAddedAmount = dPriceModValue
                ' Subtracts from the total as it stands after any earlier blocks have run for this
                ' window.
                dPriceModValue = oAVSAWPMC.GetPriceModValue("Base Price") - dPriceModValue
                oAVSAWPMC.SetPriceModValue("Base Price", dPriceModValue)
                ' Records the change under 85130 with operator "-" and the positive looked-up
                ' amount.
                AddPricingHistory("Base Price", dPriceModValue, iIdx, -1, CType(-1, SubUnitTypes), -1, "-", 85130, dAddedAmount, False)



              End If
            End If
          End If
        End If

      End If


      ' Requires the product type to be Fixed and the model answer to be "New Construction" with
      ' its question visible. These are direct field and text checks, made before any custom
      ' condition is read.
      If oWinInfo.iPType = ProductTypes.Fixed AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
        ' Compares the nominal size answer text directly, independent of the IsOversized custom
        ' condition cached by the first block.
        If oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
          ' The exterior color answer must be exactly "Beige" and its question must be visible.
          If oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor) Then
            'Script 1304 | Product Type
            'Script Type | Custom Condition - IsCasementProduct
            If oWinInfo.CFNotSet_IsCasementProduct Then

              oWinInfo.CF_IsCasementProduct = CustomCondition("IsCasementProduct", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
              oWinInfo.CFNotSet_IsCasementProduct = False
            End If
            If oWinInfo.CF_IsCasementProduct Then

              'Script 1310 | Model, Script
              'condition | IsCompleteUnit
              If oWinInfo.CFNotSet_IsCompleteUnit Then

                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                oWinInfo.CFNotSet_IsCompleteUnit = False
              End If
              ' The casement product and complete unit results are normally already cached by the
              ' earlier blocks, so these checks usually just read the stored values.
              If oWinInfo.CF_IsCompleteUnit Then


                If oWinInfo.CFNotSet_IsStandardRoundTop Then

                  oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                  oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                If Not (oWinInfo.CF_IsStandardRoundTop) Then


                  'Custom Condition - IsStandardVinylSegHead
                  If oWinInfo.CFNotSet_IsStandardVinylSegHead Then

                    oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                  End If
                  If oWinInfo.CF_IsStandardVinylSegHead Then

                    'Custom Condition - IsVinyl
                    If oWinInfo.CFNotSet_IsVinyl Then

                      oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                      oWinInfo.CFNotSet_IsVinyl = False
                    End If
                    If oWinInfo.CF_IsVinyl Then

                      'AddField - Beige Vinyl Add - Latitude CS-AW
                      ' PriceMod Name = Base Price
                      ' Attribute Name = Beige Vinyl Add - Latitude CS-AW
                      ' Default = 0

                      Dim sAttrName As String
                      Dim sQuestionA17 As String
                      Dim sQuestionA2478 As String
                      ' The first lookup key is the nominal size answer. It is known here not to
                      ' be "Oversized".
                      sQuestionA17 = oWinInfo.QV17_Unit_NominalSizeAnswer
                      ' This branch runs only when iPType equals ProductTypes.Fixed, so the second
                      ' key is always the CStr text of that one enum value.
                      sQuestionA2478 = CStr(oWinInfo.iPType)
                      sAttrName = "Beige Vinyl Add - Latitude CS-AW"
                      ' The attribute name contains "Add", but the result is subtracted below. A
                      ' positive value therefore lowers the price.
                      dPriceModValue = Me.DataAccess.LookupPricingAttr(sAttrName, "0", sQuestionA17, sQuestionA2478, Me.m_iPriceBookID)
                      dAddedAmount = dPriceModValue
                      ' Worked example: with Base Price 481.5 and a looked-up value of 12, the
                      ' total becomes 469.5.
                      dPriceModValue = oAVSAWPMC.GetPriceModValue("Base Price") - dPriceModValue
                      oAVSAWPMC.SetPriceModValue("Base Price", dPriceModValue)
                      ' Records operator "-" with the looked-up amount, under 85131.
                      AddPricingHistory("Base Price", dPriceModValue, iIdx, -1, CType(-1, SubUnitTypes), -1, "-", 85131, dAddedAmount, False)

                    End If
                  End If
                End If
              End If
            End If
          End If
        End If
      End If

      ' Selects by the literal series ID 32 rather than by product type, so this block and the
      ' previous one can both apply to the same window when each set of conditions holds.
      If oWinInfo.iSeriesID = 32 AndAlso oWinInfo.QV35_Unit_ModelAnswer = "New Construction" AndAlso IsVisible(oWinInfo.Q35_Unit_Model) Then
        If oWinInfo.QV17_Unit_NominalSizeAnswer <> "Oversized" Then
          If oWinInfo.QV74_SpeciesFinishColor_ExteriorColorAnswer = "Beige" AndAlso IsVisible(oWinInfo.Q74_SpeciesFinishColor_ExteriorColor) Then
            'Custom Condition - IsCasementAwningPicture
            If oWinInfo.CFNotSet_IsCasementAwningPicture Then

              oWinInfo.CF_IsCasementAwningPicture = CustomCondition("IsCasementAwningPicture", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
              oWinInfo.CFNotSet_IsCasementAwningPicture = False
            End If
            ' Requires IsCasementAwningPicture to be True. This beige block does not check IsVinyl
            ' or IsCasementProduct.
            If oWinInfo.CF_IsCasementAwningPicture Then

              ' Custom Condition - IsCompleteUnit
              If oWinInfo.CFNotSet_IsCompleteUnit Then

                oWinInfo.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                oWinInfo.CFNotSet_IsCompleteUnit = False
              End If
              ' The complete unit result is shared with the first, second and fifth blocks through
              ' the same cached field.
              If oWinInfo.CF_IsCompleteUnit Then

                ' Custom Condition - IsStandardRoundTop
                If oWinInfo.CFNotSet_IsStandardRoundTop Then

                  oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                  oWinInfo.CFNotSet_IsStandardRoundTop = False
                End If
                If Not (oWinInfo.CF_IsStandardRoundTop) Then

                  'Custom Condition - IsStandardVinylSegHead
                  If oWinInfo.CFNotSet_IsStandardVinylSegHead Then

                    oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                  End If
                  If oWinInfo.CF_IsStandardVinylSegHead Then

                    'AddField - Beige Vinyl Add - Latitude CSP
                    ' PriceMod Name = Base Price
                    ' Attribute Name = Beige Vinyl Add - Latitude CSP
                    ' Default = 0
                    Dim sAttrName As String
                    Dim sQuestionA17 As String
                    Dim sQuestionA2478 As String
                    ' The first key is the nominal size answer, which is never "Oversized" inside
                    ' this branch.
                    sQuestionA17 = oWinInfo.QV17_Unit_NominalSizeAnswer
                    ' The second key is empty here, whereas the CS-AW beige lookup passes the
                    ' product type text.
                    sQuestionA2478 = String.Empty
                    sAttrName = "Beige Vinyl Add - Latitude CSP"
                    ' Uses default text "0", so an attribute that yields 0 leaves the price
                    ' unchanged.
                    dPriceModValue = Me.DataAccess.LookupPricingAttr(sAttrName, "0", sQuestionA17, sQuestionA2478, Me.m_iPriceBookID)
                    dAddedAmount = dPriceModValue
                    ' Subtracts the looked-up value from the running Base Price, the same way as
                    ' the CS-AW beige step.
                    dPriceModValue = oAVSAWPMC.GetPriceModValue("Base Price") - dPriceModValue
                    oAVSAWPMC.SetPriceModValue("Base Price", dPriceModValue)
                    ' Records the change under 85132 with operator "-".
                    AddPricingHistory("Base Price", dPriceModValue, iIdx, -1, CType(-1, SubUnitTypes), -1, "-", 85132, dAddedAmount, False)

                  End If
                End If

              End If

            End If
          End If
        End If
      End If


      'LookupValue - Latitude SH Insulated glass price adder
      If oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass) Then

        ' IsVinyl is usually cached by now, since several earlier branches read it. This check
        ' only calls CustomCondition if none of them did.
        If oWinInfo.CFNotSet_IsVinyl Then

          oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
          oWinInfo.CFNotSet_IsVinyl = False
        End If
        If oWinInfo.CF_IsVinyl Then

          'Custom Condition - IsSingleHung
          If oWinInfo.CFNotSet_IsSingleHung Then

            oWinInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
            oWinInfo.CFNotSet_IsSingleHung = False
          End If
          ' The remaining blocks target single hung units, so the casement and picture results
          ' have no effect here.
          If oWinInfo.CF_IsSingleHung Then

            'Custom Condition - IsStandardRoundTop
            If oWinInfo.CFNotSet_IsStandardRoundTop Then

              oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
              oWinInfo.CFNotSet_IsStandardRoundTop = False
            End If
            If Not (oWinInfo.CF_IsStandardRoundTop) Then

              ' Custom Condition - IsStandardVinylSegHead
              If oWinInfo.CFNotSet_IsStandardVinylSegHead Then

                oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardVinylSegHead = False
              End If
              If oWinInfo.CF_IsStandardVinylSegHead Then

                'Custom Condition - IsLatitude
                If oWinInfo.CFNotSet_IsLatitude Then

                  oWinInfo.CF_IsLatitude = CustomCondition("IsLatitude", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                  oWinInfo.CFNotSet_IsLatitude = False
                End If
                ' Requires IsLatitude. The two Windquest blocks that follow require IsWindquest
                ' instead.
                If oWinInfo.CF_IsLatitude Then


                  'Custom Condition - IsLooseFrameOrSash
                  If oWinInfo.CFNotSet_IsLooseFrameOrSash Then

                    oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                  End If
                  ' Units for which IsLooseFrameOrSash is True are excluded from this adjustment
                  ' and from both Windquest adjustments.
                  If Not (oWinInfo.CF_IsLooseFrameOrSash) Then


                    'LookupValue - Latitude SH insulated glass price adder
                    ' PriceMod Name = Base Price
                    ' Dimension Name = LatitudeSHInsDeduct
                    ' Unit of Measure = Multiplier
                    ' Dynamic Mode = None
                    ' Round First = Height
                    ' Default = 0

                    dPriceModValue = Me.DimensionalLookup(oAVSAWPMC.ContainingUnit, Nothing, DimensionSets.Multiplier, False, RoundFirst.Height, "LatitudeSHInsDeduct", 0)
                    ' The dimension name says deduct, but the value is added below. A negative
                    ' lookup would lower the price and a positive one would raise it.
                    dAddedAmount = dPriceModValue
                    ' Adds the looked-up value, rounded height first in the lookup, to the running
                    ' Base Price. With 469.5 and -25, the total becomes 444.5.
                    dPriceModValue = dPriceModValue + oAVSAWPMC.GetPriceModValue("Base Price")
                    oAVSAWPMC.SetPriceModValue("Base Price", dPriceModValue)
                    ' Records operator "+" and the signed looked-up amount under 85133.
                    AddPricingHistory("Base Price", dPriceModValue, iIdx, -1, CType(-1, SubUnitTypes), -1, "+", 85133, dAddedAmount, False)

                  End If
                End If
              End If
            End If
          End If
        End If

      End If

      'LookupValue - Windquest SH insulated Glass Deduct (Impact)
      If oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass) Then

        'Custom Condition - IsVinyl
        If oWinInfo.CFNotSet_IsVinyl Then

          oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
          oWinInfo.CFNotSet_IsVinyl = False
        End If
        ' Begins the impact variant: insulated and visible glass, vinyl, single hung and IsImpact
        ' all must hold.
        If oWinInfo.CF_IsVinyl Then

          'Custom Condition | IsSingleHung
          If oWinInfo.CFNotSet_IsSingleHung Then

            oWinInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
            oWinInfo.CFNotSet_IsSingleHung = False
          End If
          If oWinInfo.CF_IsSingleHung Then

            'Custom Condition - IsImpact
            If oWinInfo.CFNotSet_IsImpact Then

              oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
              oWinInfo.CFNotSet_IsImpact = False
            End If
            ' Requires IsImpact to be True. The next block requires it to be False, and since both
            ' read one cached value, at most one Windquest deduct applies per window.
            If oWinInfo.CF_IsImpact Then

              ' Custom Condition - IsStandardRoundTop
              If oWinInfo.CFNotSet_IsStandardRoundTop Then

                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
              End If
              If Not (oWinInfo.CF_IsStandardRoundTop) Then

                ' Custom Condition - IsStandardVinylSegHead
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then

                  oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                  oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                If oWinInfo.CF_IsStandardVinylSegHead Then

                  'Custom Condition - IsWindquest
                  If oWinInfo.CFNotSet_IsWindquest Then

                    oWinInfo.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsWindquest = False
                  End If
                  ' Requires IsWindquest, so a window that qualifies for the Latitude single hung
                  ' adjustment above only also gets this one if both conditions are True.
                  If oWinInfo.CF_IsWindquest Then

                    'Custom Condition - IsLooseFrameOrSash
                    If oWinInfo.CFNotSet_IsLooseFrameOrSash Then

                      oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                      oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    ' IsLooseFrameOrSash is cached from the Latitude block when that block reached
                    ' it, so it is not evaluated a second time here.
                    If Not (oWinInfo.CF_IsLooseFrameOrSash) Then

                      'LookupValue - Windquest SH insulated Glass Deduct
                      ' PriceMod Name = Base Price
                      ' Dimension Name = WindquestSHInsDeduct-Impact
                      ' Unit of Measure = Multiplier
                      ' Dynamic Mode = None
                      ' Round First = Width
                      ' Default = 0

                      dPriceModValue = Me.DimensionalLookup(oAVSAWPMC.ContainingUnit, Nothing, DimensionSets.Multiplier, False, RoundFirst.Width, "WindquestSHInsDeduct-Impact", 0)
                      ' The impact lookup rounds width first. The non-impact variant below rounds
                      ' height first.
                      dAddedAmount = dPriceModValue
                      ' Adds the signed lookup to the running total, in the same way as the
                      ' Latitude single hung step.
                      dPriceModValue = dPriceModValue + oAVSAWPMC.GetPriceModValue("Base Price")
                      oAVSAWPMC.SetPriceModValue("Base Price", dPriceModValue)
                      ' Records the change under 85134 with operator "+".
                      AddPricingHistory("Base Price", dPriceModValue, iIdx, -1, CType(-1, SubUnitTypes), -1, "+", 85134, dAddedAmount, False)

                    End If
                  End If

                End If

              End If

            End If
          End If
        End If

      End If

      'LookupValue - Windquest SH insulated Glass Deduct (Non-Impact)
      If oWinInfo.QV23_Glass_GlassAnswer = "Insulated" AndAlso IsVisible(oWinInfo.Q23_Glass_Glass) Then

        'Custom Condition - IsVinyl
        If oWinInfo.CFNotSet_IsVinyl Then

          oWinInfo.CF_IsVinyl = CustomCondition("IsVinyl", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
          oWinInfo.CFNotSet_IsVinyl = False
        End If
        ' Begins the non-impact variant: the same gates as the impact block, except that IsImpact
        ' must be False.
        If oWinInfo.CF_IsVinyl Then

          'Custom Condition | IsSingleHung
          If oWinInfo.CFNotSet_IsSingleHung Then

            oWinInfo.CF_IsSingleHung = CustomCondition("IsSingleHung", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
            oWinInfo.CFNotSet_IsSingleHung = False
          End If
          If oWinInfo.CF_IsSingleHung Then

            'Custom Condition - IsImpact; NOT
            If oWinInfo.CFNotSet_IsImpact Then

              oWinInfo.CF_IsImpact = CustomCondition("IsImpact", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
              oWinInfo.CFNotSet_IsImpact = False
            End If
            ' This is the only gate that differs from the impact block, and it makes the two
            ' deducts mutually exclusive.
            If Not (oWinInfo.CF_IsImpact) Then

              ' Custom Condition - IsStandardRoundTop
              If oWinInfo.CFNotSet_IsStandardRoundTop Then

                oWinInfo.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                oWinInfo.CFNotSet_IsStandardRoundTop = False
              End If
              If Not (oWinInfo.CF_IsStandardRoundTop) Then

                ' Custom Condition - IsStandardVinylSegHead
                If oWinInfo.CFNotSet_IsStandardVinylSegHead Then

                  oWinInfo.CF_IsStandardVinylSegHead = CustomCondition("IsStandardVinylSegHead", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                  oWinInfo.CFNotSet_IsStandardVinylSegHead = False
                End If
                If oWinInfo.CF_IsStandardVinylSegHead Then

                  'Custom Condition - IsWindquest
                  If oWinInfo.CFNotSet_IsWindquest Then

                    oWinInfo.CF_IsWindquest = CustomCondition("IsWindquest", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                    oWinInfo.CFNotSet_IsWindquest = False
                  End If
                  If oWinInfo.CF_IsWindquest Then

                    'Custom Condition - IsLooseFrameOrSash
                    If oWinInfo.CFNotSet_IsLooseFrameOrSash Then

                      oWinInfo.CF_IsLooseFrameOrSash = CustomCondition("IsLooseFrameOrSash", New CustomPricingConditionParam(oAVSAWPMC, Me.m_iPriceBookID))
                      oWinInfo.CFNotSet_IsLooseFrameOrSash = False
                    End If
                    If Not (oWinInfo.CF_IsLooseFrameOrSash) Then

                      'LookupValue - Windquest SH insulated Glass Deduct
                      ' PriceMod Name = Base Price
                      ' Dimension Name = WindquestSHInsDeduct-NonImpact
                      ' Unit of Measure = Multiplier
                      ' Dynamic Mode = None
                      ' Round First = Height
                      ' Default = 0

                      dPriceModValue = Me.DimensionalLookup(oAVSAWPMC.ContainingUnit, Nothing, DimensionSets.Multiplier, False, RoundFirst.Height, "WindquestSHInsDeduct-NonImpact", 0)
                      ' The value comes from the non-impact dimension name, rounded height first,
                      ' with 0 as the default.
                      dAddedAmount = dPriceModValue
                      ' Adds the signed lookup to the running total. This is the last change to
                      ' Base Price for this window before the loop moves to the next index.
                      dPriceModValue = dPriceModValue + oAVSAWPMC.GetPriceModValue("Base Price")
                      oAVSAWPMC.SetPriceModValue("Base Price", dPriceModValue)
                      ' Records the change under 85135. This is the final history entry this
                      ' method can write for a window.
                      AddPricingHistory("Base Price", dPriceModValue, iIdx, -1, CType(-1, SubUnitTypes), -1, "+", 85135, dAddedAmount, False)
                    End If
                  End If
                End If
              End If
            End If
          End If
        End If
      End If
    Next iIdx
  End Sub

#End Region

End Class
