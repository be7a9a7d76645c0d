' Works out frame-only prices for window and door units in a partial pricing class, from the
' unit's question answers and price-book lookups. FrameOnlyPrice sorts the unit with the CC_
' product tests and gets a base price and a sash-only price from custom values. It lets the
' VistaLuxe and Ultra tilt-turn overrides replace that base, then takes the first matching branch,
' which subtracts sash prices, applies a multiplier or adds table-driven base and per-foot
' charges. It returns 0 for Vivante units and for VistaLuxe swinging-door transoms with loose
' sash-set frames. NewExteriorDoorFramePrice prices an exterior door frame from a cubic in width
' plus height, then applies margin, discount, oversized, thickness and series adjustments. With
' Option Strict Off, Object-typed temporaries can be multiplied by Single values through late
' binding.
Option Strict Off
Option Explicit On

Imports TormeVex.GeneralMath

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

#Region "Pricing Functions"

#Region "Private Shared Functions"

    ''' <summary>
    ''' Lookup Frame Only Price
    ''' </summary>
    ''' <param name="oCommon">Common Object</param>
    ''' <param name="oWindow">Window Object</param>
    ''' <returns>The Frame Only Price using the lookup table method</returns>
    Private Function FrameOnlyPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim b_oProd_IsCasement As Boolean
        Dim b_oProd_IsAwning As Boolean
        Dim f_SashOnlyPrice As Single
        Dim b_oProd_IsDoubleHung As Boolean
        Dim b_oProd_IsDoubleSingleHungTransom As Boolean
        Dim b_oProd_IsCasementAwningPicture As Boolean
        Dim b_oProd_IsCasementAwningTransom As Boolean
        Dim b_oProd_IsInswingCasement As Boolean
        Dim b_oProd_IsDoubleSingleHungStudio As Boolean
        Dim b_oProd_IsPocketWindow As Boolean
        Dim b_oProd_IsInswingFrenchCasement As Boolean
        Dim b_oProd_IsCasementTransomPicture As Boolean
        Dim b_oProd_IsMagnumProduct As Boolean
        Dim b_oProd_IsOWClassic As Boolean
        Dim b_oProd_IsSpecialGeo As Boolean
        Dim b_oProd_IsRectangle As Boolean
        Dim b_oProd_IsDoubleSlider As Boolean
        Dim b_oProd_IsFoldingDoorOrWindow As Boolean
        Dim b_oProd_IsExteriorDoor As Boolean
        Dim b_oProd_IsFourWide As Boolean
        Dim b_oProd_IsInteriorDoor As Boolean
        Dim b_oProd_IsSwingingDoorTransom As Boolean
        Dim b_oProd_IsFirstOfMultiWideCS As Boolean
        Dim b_oProd_IsLooseFrame As Boolean
        Dim b_oProd_IsGeometric As Boolean
        Dim b_oProd_IsFrenchCasement As Boolean
        Dim b_oProd_IsSlidingDoorTransom As Boolean
        Dim b_oProd_CsmtProfileDoorTransom As Boolean
        Dim b_oProd_IsSlidingDoor As Boolean
        Dim b_oProd_IsTripleSlider As Boolean
        Dim b_oProd_IsQuadSliding As Boolean
        Dim b_oProd_IsDoubleSliding As Boolean
        Dim b_oProd_IsSingleSliding As Boolean
        Dim b_oProd_IsTripleSliding As Boolean

        Dim b_oProd_IsCasementBay As Boolean
        Dim b_oProd_IsCasementBow As Boolean
        Dim b_oProd_IsStandardSizeBow As Boolean
        Dim b_oProd_IsStandardSizeBay As Boolean
        Dim b_oProd_IsDoubleHungBay As Boolean
        Dim b_oProd_IsSingleHungBay As Boolean
        Dim b_oProd_IsStudioOfDHSHBay As Boolean

        Dim b_oProd_IsVistaLuxeDirectSet As Boolean
        Dim b_oProd_IsVivante As Boolean
        Dim b_oProd_IsSashKit As Boolean
        Dim b_oProd_IsSingleHung As Boolean
        Dim b_oProd_IsMajestaDH As Boolean
        Dim b_oProd_IsTiltTurn As Boolean
        Dim b_oProd_IsStandardRoundTop As Boolean
        Dim b_oProd_IsSpecialRadius As Boolean
        Dim b_oProd_IsSpecialGeoStat As Boolean
        Dim b_oProd_IsSpecialGeoVent As Boolean
        Dim b_oProd_IsVentCSAWGroup As Boolean
        Dim b_oProd_IsMagnumStudio As Boolean
        Dim b_oProd_IsMagnumTransom As Boolean
        Dim b_oProd_IsMajestaProduct As Boolean
        Dim b_oProd_IsMajestaStudio As Boolean

        Dim i_priceBookID As Integer

        Dim f_multiplier As Single
        Dim f_lookupMultiplier As Single
        Dim f_FrameOnlyPrice As Single
        ' Both accumulators start at 0, so any path that assigns nothing returns 0.
        Dim f_FrameOnlyBasePrice As Single = 0
        Dim f_FrameOnlyPriceNoMarkup As Single = 0
        Dim f_widthOfMW_CSSet As Single
        Dim tempBufferValue As Single
        Dim tempPF As Single

        Dim str_oWin As String
        Dim str_hinging As String
        Dim str_nominalSize As String
        Dim str_tempPricingLookupTabe As String
        Dim str_tempModelTyped As String

        Dim str_tempColor As String
        Dim str_tempGlass As String
        Dim str_TemplookupCat As String
        Dim str_TemplookupSubCat1 As String
        Dim str_TemplookupSubCat2 As String


        ' Define types

        Dim b_MultiWideCSPricing As Boolean
        Dim b_useFormulaBasedPricing As Boolean
        Dim b_isVistaLuxeProduct As Boolean
        Dim d_boxSizePerFt As Single


        f_SashOnlyPrice = 0
        f_FrameOnlyPrice = 0
        f_lookupMultiplier = 0
        tempBufferValue = 0
        tempPF = 0

        ' Every LookupPricingAttr call below passes this price-book id as its last argument, so
        ' all tables are read from the unit's own price book.
        i_priceBookID = GetPriceBookID(oWindow.LibraryObject)
        str_nominalSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
        str_hinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        ' Only the triple-slider multiplier lookup and the door-transom thickness multiplier use
        ' this "Pricing Lookup" answer, as their category key.
        str_oWin = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
        str_tempModelTyped = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        str_tempGlass = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        str_TemplookupCat = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        str_TemplookupSubCat2 = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
        str_TemplookupSubCat1 = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True)
        ' The series name is used as the table name for the sliding-door thickness multiplier, and
        ' a "Ultra Series" value enables the tilt-turn base override.
        str_tempPricingLookupTabe = oWindow.SeriesName
        ' The series id, turned into a string, is the category key for the Magnum, Viewport,
        ' four-wide and geometric lookups, and part of the series-and-shape key.
        str_tempColor = CStr(oWindow.SeriesID)

        'Determine Product Type
        b_oProd_IsVivante = CC_IsVivante(oWindow)


        ' For a Vivante unit nothing below runs and no Return is reached, so the function gives
        ' back the Single default of 0.
        If Not b_oProd_IsVivante = True Then
            b_oProd_IsCasement = CC_IsCasement(oWindow)
            b_oProd_IsAwning = CC_IsAwning(oWindow)

            b_oProd_IsFrenchCasement = CC_IsFrenchCasement(oWindow)
            b_oProd_IsCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
            b_oProd_IsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
            b_oProd_IsInswingCasement = CC_IsInswingCasement(oWindow)

            b_oProd_IsInswingFrenchCasement = CC_IsInswingFrenchCasement(oWindow)

            b_oProd_IsCasementTransomPicture = CC_IsCasementTransomPicture(oWindow)
            b_MultiWideCSPricing = CC_MultiWideCasementPricing(oWindow)
            b_oProd_IsFirstOfMultiWideCS = CC_IsFirstOfMultiWideCS(oWindow)
            b_oProd_IsSashKit = CC_IsSashKit(oWindow)

            b_oProd_IsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oWindow)
            b_oProd_IsDoubleHung = CC_IsDoubleHung(oWindow)
            b_oProd_IsSingleHung = CC_IsSingleHung(oWindow)
            b_oProd_IsPocketWindow = CC_IsPocketWindow(oWindow)
            b_oProd_IsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(oWindow)
            b_oProd_IsDoubleSlider = CC_IsDoubleSlider(oWindow)

            b_oProd_IsTripleSlider = CC_IsTripleSlider(oWindow)

            b_oProd_IsMajestaDH = CC_IsMajestaDH(oWindow)
            b_oProd_IsMagnumProduct = CC_IsMagnumProduct(oWindow)
            b_oProd_IsOWClassic = CC_IsOWClassic(oWindow)
            b_oProd_IsRectangle = CC_IsRectangle(oWindow)

            b_oProd_IsTiltTurn = CC_IsTiltTurn(oWindow)

            b_oProd_IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(oWindow)
            b_oProd_IsInteriorDoor = CC_IsInteriorDoor(oWindow)
            b_oProd_IsExteriorDoor = CC_IsExteriorDoor(oWindow)
            b_oProd_IsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
            b_oProd_IsSlidingDoor = CC_IsSlidingDoor(oWindow)
            b_oProd_IsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)

            b_oProd_IsCasementBay = CC_IsCasementBay(oWindow)
            b_oProd_IsCasementBow = CC_IsCasementBow(oWindow)
            b_oProd_IsStandardSizeBow = CC_IsStandardSizeBow(oWindow)
            b_oProd_IsStandardSizeBay = CC_IsStandardSizeBay(oWindow)
            b_oProd_IsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
            b_oProd_IsSingleHungBay = CC_IsSingleHungBay(oWindow)
            b_oProd_IsStudioOfDHSHBay = CC_IsStudioOfDHSHBay(oWindow)

            b_oProd_IsStandardRoundTop = CC_IsStandardRoundTop(oWindow)
            b_oProd_IsSpecialRadius = CC_IsSpecialRadius(oWindow)
            b_oProd_IsSpecialGeoStat = CC_IsSpecialGeoStat(oWindow)
            b_oProd_IsSpecialGeoVent = CC_IsSpecialGeoVent(oWindow)
            b_oProd_IsSpecialGeo = CC_IsSpecialGeo(oWindow)
            b_oProd_IsFourWide = CC_IsFourWide(oWindow)

            b_useFormulaBasedPricing = CC_UseFormulaBasedPricing(oWindow)

            b_oProd_IsLooseFrame = CC_IsLooseFrame(oWindow)
            b_oProd_IsGeometric = CC_IsGeometric(oWindow)

            b_oProd_IsVentCSAWGroup = CC_IsVentCSAWGroup(oWindow)

            b_oProd_CsmtProfileDoorTransom = CC_CsmtProfileDoorTransom(oWindow)

            b_oProd_IsSingleSliding = CC_IsSingleSliding(oWindow)
            b_oProd_IsDoubleSliding = CC_IsDoubleSliding(oWindow)
            b_oProd_IsTripleSliding = CC_IsTripleSliding(oWindow)
            b_oProd_IsQuadSliding = CC_IsQuadSliding(oWindow)
            f_multiplier = 0

            b_isVistaLuxeProduct = CC_IsVistaLuxe(oWindow)
            b_oProd_IsVistaLuxeDirectSet = CC_IsVistaLuxeDirectSet(oWindow)

            ' This per-foot box size is later multiplied by the per-foot (PF) charges in the
            ' Magnum and geometric branches.
            d_boxSizePerFt = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", oCommon, oWindow)
            b_oProd_IsMagnumStudio = False
            ' This is an exact match on the model answer, while the Magnum/Majesta transom branch
            ' below only needs the words to appear inside the model text.
            If str_tempModelTyped = "Match Magnum Profile" And b_oProd_IsDoubleSingleHungStudio = True Then
                b_oProd_IsMagnumStudio = True
            End If

            b_oProd_IsMagnumTransom = False
            If str_tempModelTyped = "Match Magnum Profile" And b_oProd_IsDoubleSingleHungTransom = True Then
                b_oProd_IsMagnumTransom = True
            End If

            b_oProd_IsMajestaProduct = False
            ' String.Contains is an ordinal, case-sensitive test, so a model answer with different
            ' casing is not treated as Majesta.
            If str_tempModelTyped.Contains("Majesta") = True Then
                b_oProd_IsMajestaProduct = True
            End If

            b_oProd_IsMajestaStudio = False 'styl 20180401
            If b_oProd_IsDoubleSingleHungStudio = True And b_oProd_IsMajestaProduct = True Then
                b_oProd_IsMajestaStudio = True 'styl 20180401
            End If

            ' A Direct Set frame type on these picture and transom units forces the
            ' special-geometry flag, which keeps them out of the main calculation block and sends
            ' them to the round-top or lookup branches. Because Or and And do not short-circuit,
            ' every operand is evaluated.
            If (b_oProd_IsCasementAwningPicture Or b_oProd_IsCasementAwningTransom Or b_oProd_IsDoubleSingleHungTransom) And str_TemplookupSubCat2.Contains("Direct Set") Then 'styl2018-02-01
                b_oProd_IsSpecialGeo = True
            End If

            '#5738
            If b_oProd_IsSwingingDoorTransom And str_TemplookupSubCat2 = "Sash Set" And b_oProd_IsLooseFrame Then b_oProd_IsSpecialGeo = True
            '#5567
            If b_isVistaLuxeProduct And b_oProd_IsSwingingDoorTransom And str_TemplookupSubCat2 = "Sash Set" And b_oProd_IsLooseFrame Then Exit Function

            ' This width count multiplies the sash or frame price in the multi-wide casement and
            ' standard bow/bay branches, e.g. a 3-wide set.
            f_widthOfMW_CSSet = oWindow.ParentWindowset.LayoutQuestions.Item("Number Wide").CurrentFloatValue

            'Main Frame Only Price
            If b_useFormulaBasedPricing = False Then
                ' Formula-based pricing chooses which custom value supplies the base. Later
                ' overrides may still replace it.
                f_FrameOnlyBasePrice = CustomValue("ReturnBasePrice", oCommon, oWindow)
            Else
                f_FrameOnlyBasePrice = CustomValue("ReturnBasePriceByFormula", oCommon, oWindow)
            End If

            'Lookup Sliding Only
            If b_oProd_IsSingleSliding = True Or b_oProd_IsDoubleSliding = True Or b_oProd_IsTripleSliding = True Or b_oProd_IsQuadSliding = True Then
                ' Sliding units get their base scaled by a table multiplier, e.g. 1000 × 0.6 =
                ' 600. Both the price and the base take that value, and because sliding units are
                ' excluded from the main block, the nonzero price makes the final "<= 0" lookup
                ' branch skip them unless an earlier branch matches.
                Dim str_slidingLookup As String
                Dim str_slidingCat As String
                Dim str_slidingSubCat As String
                str_slidingLookup = "Frame Only"
                str_slidingCat = "916 Sliding"
                str_slidingSubCat = "Multiplier"
                f_multiplier = oWindow.LookupPricingAttr(str_slidingLookup, "624", str_slidingCat, str_slidingSubCat, i_priceBookID)
                f_FrameOnlyPrice = f_FrameOnlyBasePrice * f_multiplier
                f_FrameOnlyBasePrice = f_FrameOnlyPrice
            End If

            'Get Sash Only Price
            f_SashOnlyPrice = CustomValue("ReturnSashOnlyPrice", oCommon, oWindow)


            'NextGen Vista Luxe Pricing
            If (b_isVistaLuxeProduct = True) Then
                f_FrameOnlyBasePrice = CustomValue("ReturnVistaLuxeBasePrice", oCommon, oWindow)
                ' AndAlso short-circuits, so the size test only runs for sliding doors.
                If (b_oProd_IsSlidingDoor = True) AndAlso (str_nominalSize = "Oversized") Then
                    f_FrameOnlyBasePrice = CustomValue("ReturnBasePriceByFormula", oCommon, oWindow)
                End If
            End If

            'Nextgen Ultra Series Pricing
            If b_oProd_IsTiltTurn = True AndAlso str_tempPricingLookupTabe = "Ultra Series" Then
                ' The Ultra tilt-turn override comes last, so it wins over the VistaLuxe base if
                ' both apply.
                f_FrameOnlyBasePrice = CustomValue("ReturnUltraTiltTurnBasePrice", oCommon, oWindow)
            End If

            '''''''''''''''''''''''''''''
            'Main Frame Only Calculation
            '''''''''''''''''''''''''''''
            If b_oProd_IsSpecialGeo = False AndAlso b_oProd_IsSlidingDoor = False AndAlso b_oProd_IsSwingingDoorTransom = False AndAlso (b_oProd_IsSlidingDoorTransom = False OrElse (b_oProd_IsSlidingDoorTransom = True AndAlso b_oProd_CsmtProfileDoorTransom = True)) _
            AndAlso Not b_oProd_IsMagnumStudio AndAlso Not b_oProd_IsMagnumTransom AndAlso Not b_oProd_IsSingleSliding AndAlso Not b_oProd_IsDoubleSliding AndAlso Not b_oProd_IsTripleSliding AndAlso Not b_oProd_IsQuadSliding Then
                ' The main block is reached only when the unit is not special geometry, a sliding
                ' door, a swinging-door transom, a sliding-door transom without casement profile,
                ' a Magnum studio or transom, or any sliding unit. Inside it the first matching
                ' ElseIf wins. If none match, the price stays 0.
                If b_oProd_IsFrenchCasement = False AndAlso b_oProd_IsInswingFrenchCasement = False AndAlso b_oProd_IsFirstOfMultiWideCS = True AndAlso b_MultiWideCSPricing = False AndAlso b_oProd_IsStudioOfDHSHBay = False AndAlso b_oProd_IsTripleSlider = False AndAlso b_oProd_IsVistaLuxeDirectSet = False AndAlso b_oProd_IsOWClassic = False AndAlso b_oProd_IsDoubleHung = False AndAlso b_oProd_IsSingleHung = False Then
                    ' This case is the first unit of a multi-wide casement set without multi-wide
                    ' pricing. One sash is deducted, e.g. 800 − 150 = 650.
                    f_FrameOnlyPrice = (f_FrameOnlyBasePrice - f_SashOnlyPrice)
                ElseIf b_oProd_IsCasementAwningPicture = True Or b_oProd_IsCasementAwningTransom = True Then
                    f_FrameOnlyPrice = (f_FrameOnlyBasePrice - f_SashOnlyPrice)
                ElseIf (b_oProd_IsDoubleHung = True OrElse b_oProd_IsSingleHung = True) AndAlso b_oProd_IsMagnumProduct = False AndAlso b_oProd_IsMajestaDH = False AndAlso b_oProd_IsOWClassic = False Then
                    ' Plain double- and single-hung units (not Magnum, Majesta DH or OW Classic)
                    ' keep the full base with no sash deduction.
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice
                ElseIf b_oProd_IsOWClassic = True Then
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice - f_SashOnlyPrice
                ElseIf (b_oProd_IsDoubleHung = True OrElse b_oProd_IsSingleHung = True) AndAlso (b_oProd_IsMagnumProduct = True OrElse b_oProd_IsMajestaDH = True) Then
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice - f_SashOnlyPrice
                ElseIf b_oProd_IsVistaLuxeDirectSet Then
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice
                ElseIf b_oProd_IsFrenchCasement = True Or b_oProd_IsInswingFrenchCasement = True Then
                    ' French casements have two sashes, so two are deducted, e.g. 900 − 2 × 150 =
                    ' 600.
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice - (2 * f_SashOnlyPrice)
                ElseIf b_MultiWideCSPricing = True AndAlso b_oProd_IsFirstOfMultiWideCS = True AndAlso b_oProd_IsCasementBow = False AndAlso b_oProd_IsCasementBay = False AndAlso b_oProd_IsAwning = False AndAlso Not (str_nominalSize = "Oversized") Then
                    ' The first unit of a multi-wide casement set with multi-wide pricing takes a
                    ' fixed fraction of the base when it is not an awning and not oversized, e.g.
                    ' 1000 × 0.43 = 430.
                    f_multiplier = 0.43 'styl2018-02-01
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice * f_multiplier
                ElseIf b_MultiWideCSPricing = True AndAlso b_oProd_IsFirstOfMultiWideCS = True AndAlso b_oProd_IsCasementBow = False AndAlso b_oProd_IsCasementBay = False AndAlso (b_oProd_IsAwning = True OrElse str_nominalSize = "Oversized") Then
                    ' For an awning or oversized unit in that case, the per-unit difference is
                    ' scaled by the set width, e.g. (800 − 150) × 3 = 1950.
                    f_FrameOnlyPrice = (f_FrameOnlyBasePrice - f_SashOnlyPrice) * f_widthOfMW_CSSet
                ElseIf b_oProd_IsTiltTurn = True Then 'STYL2017-07-01
                    f_FrameOnlyPrice = (f_FrameOnlyBasePrice - f_SashOnlyPrice)
                ElseIf b_oProd_IsTripleSlider Then
                    ' The triple-slider multiplier is looked up by the "Pricing Lookup" answer. A
                    ' 0 from the lookup yields a 0 price.
                    f_lookupMultiplier = LookupPricingAttr("Frame Only Multiplier-Triple Slider 2017", "0", str_oWin, "", i_priceBookID)
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice * f_lookupMultiplier
                ElseIf (b_oProd_IsCasementBow = True AndAlso b_oProd_IsStandardSizeBow = False) OrElse (b_oProd_IsCasementBay = True AndAlso b_oProd_IsStandardSizeBay = False) Then
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice - f_SashOnlyPrice
                ElseIf b_oProd_IsCasementBow = True AndAlso b_oProd_IsStandardSizeBow = True AndAlso b_oProd_IsFirstOfMultiWideCS = True Then
                    ' This is the first unit of a standard bow. It deducts one sash per unit in
                    ' the set, e.g. 2000 − 150 × 4 = 1400.
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice - (f_SashOnlyPrice * f_widthOfMW_CSSet)
                ElseIf b_oProd_IsCasementBay = True AndAlso b_oProd_IsStandardSizeBay = True AndAlso b_oProd_IsFirstOfMultiWideCS = True Then
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice - (f_SashOnlyPrice * f_widthOfMW_CSSet)
                ElseIf b_oProd_IsStudioOfDHSHBay = True AndAlso b_oProd_IsStandardSizeBay = False Then
                    f_FrameOnlyPrice = f_FrameOnlyBasePrice - f_SashOnlyPrice
                ElseIf b_oProd_IsStudioOfDHSHBay = True AndAlso b_oProd_IsStandardSizeBay = True Then
                    ' The studio of a standard-size DH/SH bay prices as the negated sash price,
                    ' e.g. a 120 sash gives −120, a credit.
                    f_FrameOnlyPrice = (f_SashOnlyPrice * -1)
                End If

            ElseIf (b_oProd_IsStandardRoundTop = True) OrElse (b_oProd_IsSpecialRadius = True AndAlso f_FrameOnlyBasePrice > f_SashOnlyPrice) Then
                ' This branch covers standard round tops, and special radius units only when the
                ' base exceeds the sash price. For a loose Direct Set frame the sash price is
                ' recomputed from the per-sq-ft rate.
                If str_TemplookupSubCat2 = "Direct Set" AndAlso b_oProd_IsLooseFrame Then
                    Dim f_perSqFtPrice As Single
                    Dim f_dblBoxSizeSqFt As Single
                    f_perSqFtPrice = 0
                    f_dblBoxSizeSqFt = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)

                    f_perSqFtPrice = LookupPricingAttr("NGI", "479", "-", "-", i_priceBookID) 'Get per sqft price

                    f_SashOnlyPrice = SharedLibrary.MathHelpers.Round((f_dblBoxSizeSqFt * f_perSqFtPrice), 1, RoundDirection.roundUp) 'Multiply the per sqft price with the total sqft to get the sash-only price
                    ' The sash price is negated here, so the subtraction below adds it, e.g. 12 sq
                    ' ft × 10.5 = 126 gives 500 − (−126) = 626.
                    f_SashOnlyPrice = (f_SashOnlyPrice * -1)
                End If
                f_FrameOnlyPrice = (f_FrameOnlyBasePrice - f_SashOnlyPrice)
            ElseIf b_oProd_IsMagnumStudio = True OrElse (b_oProd_IsMajestaStudio = True AndAlso b_oProd_IsSpecialGeo = False) Then 'styl 20180401
                ' Magnum studios, and Majesta studios that are not special geometry, are priced as
                ' a base charge plus a per-foot charge. The rectangle or geometric table is chosen
                ' by shape, e.g. 150 + 9 × 12 = 258.
                Dim f_temp As Object
                tempBufferValue = LookupPricingAttr("Magnum Studio Base Charge Rect 2017", "0", str_tempColor, "", i_priceBookID)

                f_temp = d_boxSizePerFt
                If b_oProd_IsRectangle = False Then
                    tempPF = LookupPricingAttr("Magnum Studio PF Charge Geo 2017", "0", str_tempColor, "", i_priceBookID)
                    tempPF = tempPF * f_temp
                Else
                    tempPF = LookupPricingAttr("Magnum Studio PF Charge Rect 2017", "0", str_tempColor, "", i_priceBookID)
                    tempPF = tempPF * f_temp
                End If

                f_FrameOnlyPrice = tempBufferValue + tempPF
            ElseIf (str_tempModelTyped.Contains("Magnum") = True Or str_tempModelTyped.Contains("Majesta") = True) AndAlso (b_oProd_IsDoubleSingleHungTransom = True OrElse b_oProd_IsDoubleSingleHungStudio = True) Then
                ' This catches Magnum or Majesta transoms and studios not taken above, for example
                ' a Majesta studio flagged special geometry. The formula is the same, with the
                ' rectangle test reversed.
                Dim f_temp As Object
                tempBufferValue = LookupPricingAttr("Magnum Transom Base Charge Rect 2017", "0", str_tempColor, "", i_priceBookID)

                f_temp = d_boxSizePerFt
                If b_oProd_IsRectangle = True Then
                    tempPF = LookupPricingAttr("Magnum Transom PF Charge Rect 2017", "0", str_tempColor, "", i_priceBookID)
                Else
                    tempPF = LookupPricingAttr("Magnum Transom PF Charge Geo 2017", "0", str_tempColor, "", i_priceBookID)
                End If
                tempPF = tempPF * f_temp

                f_FrameOnlyPrice = tempBufferValue + tempPF
            ElseIf b_oProd_IsSlidingDoor = True AndAlso (str_nominalSize <> "Oversized") AndAlso (str_hinging <> "AFA") Then 'STYL2018-01-01 Sliding Door

                ' This branch covers standard-size, non-AFA sliding doors. Viewport models read a
                ' single table. Other models read the four-wide or general table, then apply a
                ' series and thickness multiplier.
                If str_tempModelTyped <> "Viewport" Then
                    If b_oProd_IsFourWide = False Then
                        f_FrameOnlyPrice = LookupPricingAttr("GA Frame Only Prices 2017", "0", str_TemplookupCat, str_nominalSize, i_priceBookID)
                    ElseIf b_oProd_IsFourWide = True Then
                        f_FrameOnlyPrice = LookupPricingAttr("", "1790", str_tempColor, str_nominalSize, i_priceBookID)
                    End If
                    Dim tempStr As String
                    tempStr = str_tempPricingLookupTabe
                    ' The VistaLuxe Collection series is looked up under a different table name.
                    ' The doubled quotes below are a VB escape, so the answers compared end in a
                    ' single inch mark.
                    If tempStr = "VistaLuxe Collection" Then tempStr = "VistaLuxeComp"
                    Dim tempStr1, tempStr2 As String
                    tempStr1 = "-"
                    tempStr2 = "-"
                    If str_TemplookupSubCat1 = "1 3/4""" Then
                        tempStr2 = "1.75"
                    ElseIf str_TemplookupSubCat1 = "2 1/4""" Then
                        tempStr2 = "2.25"
                    End If
                    f_lookupMultiplier = LookupPricingAttr(tempStr, "1682", tempStr2, tempStr1, i_priceBookID)
                    ' A multiplier outside the open range 0 to 999 is ignored, and then the
                    ' unmultiplied price is also left unrounded. For example 700 × 1.1 = 770 is
                    ' rounded up.
                    If f_lookupMultiplier > 0 And f_lookupMultiplier < 999 Then
                        f_FrameOnlyPrice = f_FrameOnlyPrice * f_lookupMultiplier
                        f_FrameOnlyPrice = SharedLibrary.MathHelpers.Round(f_FrameOnlyPrice, 1, RoundDirection.roundUp)
                    End If
                Else
                    f_FrameOnlyPrice = LookupPricingAttr("VP Frame Only Prices 2017", "0", str_tempColor, str_nominalSize, i_priceBookID)
                End If

            ElseIf b_oProd_IsSlidingDoor = True AndAlso str_hinging = "AFA" Then
                ' AFA hinging is tested before size, so an oversized AFA door still takes the
                ' formula price here, ignoring any base override.
                f_FrameOnlyPrice = CustomValue("ReturnBasePriceByFormula", oCommon, oWindow)
            ElseIf b_oProd_IsSlidingDoor = True AndAlso str_nominalSize = "Oversized" Then
                ' Oversized doors start from the base, which may be the VistaLuxe override, then
                ' apply the same series and thickness multiplier as the standard branch.
                f_FrameOnlyPrice = f_FrameOnlyBasePrice
                Dim tempStr As String
                tempStr = str_tempPricingLookupTabe
                If tempStr = "VistaLuxe Collection" Then tempStr = "VistaLuxeComp"
                Dim tempStr1, tempStr2 As String
                tempStr1 = "-"
                tempStr2 = "-"
                If str_TemplookupSubCat1 = "1 3/4""" Then
                    tempStr2 = "1.75"
                ElseIf str_TemplookupSubCat1 = "2 1/4""" Then
                    tempStr2 = "2.25"
                End If
                f_lookupMultiplier = LookupPricingAttr(tempStr, "1682", tempStr2, tempStr1, i_priceBookID)
                If f_lookupMultiplier > 0 And f_lookupMultiplier < 999 Then
                    f_FrameOnlyPrice = f_FrameOnlyPrice * f_lookupMultiplier
                    f_FrameOnlyPrice = SharedLibrary.MathHelpers.Round(f_FrameOnlyPrice, 1, RoundDirection.roundUp)
                End If
            ElseIf f_FrameOnlyPrice <= 0 Then
                'Use Sash Set lookup
                Dim f_temp As Object
                Dim seriesShape As Object
                ' This fallback runs only when no branch above set a positive price. It adds a
                ' geometric base charge to a per-foot charge scaled by box size.
                f_temp = d_boxSizePerFt
                ' The base-charge key joins series id and shape id, e.g. series 12 and shape 3
                ' give "12||3".
                seriesShape = str_tempColor & "||" & oWindow.ShapeID
                ' Studios and geometric vent casement/awning units are looked up as Sash Set
                ' whatever their Frame Type answer. Only this local copy changes.
                If b_oProd_IsDoubleSingleHungStudio = True OrElse (b_oProd_IsVentCSAWGroup = True AndAlso b_oProd_IsGeometric = True) Then
                    str_TemplookupSubCat2 = "Sash Set"
                End If

                tempBufferValue = LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", seriesShape, str_TemplookupSubCat2, i_priceBookID)
                tempPF = LookupPricingAttr("Geometric PF Non-Vinyl 2017", "0", str_tempColor, str_TemplookupSubCat2, i_priceBookID)
                tempPF = tempPF * f_temp
                f_FrameOnlyPrice = tempBufferValue + tempPF
            End If

            'Multiplier for 2 1/4
            If b_oProd_IsSwingingDoorTransom AndAlso str_TemplookupSubCat1 = "2 1/4""" Then
                ' Swinging-door transoms with a 2 1/4" frame are multiplied after whichever branch
                ' priced them, then rounded up. A 0 lookup zeroes the price.
                f_lookupMultiplier = LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", str_oWin, "", i_priceBookID)
                f_FrameOnlyPrice = SharedLibrary.MathHelpers.Round(f_FrameOnlyPrice * f_lookupMultiplier, 1, RoundDirection.roundUp)
            End If

            ' The price is returned with no markup applied, despite being copied into a separate
            ' variable.
            f_FrameOnlyPriceNoMarkup = f_FrameOnlyPrice
            Return f_FrameOnlyPriceNoMarkup
        End If


    End Function

    ''' <summary>
    ''' Prices an exterior door frame as a cubic in width plus height, with coefficients read from
    ''' one lookup id keyed by series and panel code. The result is then divided by margin and
    ''' discount, gets an oversized surcharge, and has thickness and Classic factors applied before
    ''' rounding.
    ''' </summary>
    Private Function NewExteriorDoorFramePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim actualPrice As Single = 0
        Dim a1, b1, c1 As Single

        Dim oTopWindow As Window
        Dim UIscaleMax As Double
        Dim Settings_Fractions As Double
        Dim d_unitOverallSizeSqFt As Double
        Dim d_sizeCubed As Double
        Dim d_sizeSquared As Double
        Dim seriesName As String
        Dim frameThicknessQuestion As String
        Dim priceCode As String
        Dim lookupName As String
        Dim d_overallSizePerLnrFt As Single

        Dim itemNumber As Integer

        Dim f_frameCostMarkupFactor As Single
        Dim f_frameCostMarkupMargin As Single
        Dim f_frameCostMarkupDiscount As Single
        Dim adj As Single

        adj = 0
        f_frameCostMarkupMargin = 0
        f_frameCostMarkupDiscount = 0
        f_frameCostMarkupFactor = 0

        ' The loop walks up to the outermost window, so the price book, series and answers come
        ' from the top unit, while size and panel count still come from the passed window.
        oTopWindow = oWindow
        Do While Not oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
        Loop
        itemNumber = GetPriceBookID(oTopWindow.LibraryObject)

        Dim modelType As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Hinging", True)
        Dim Q1 As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Frame Thickness", True)
        Dim Q2 As String = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Nominal Size", False)

        Dim Number_Wide As Single = 0
        ' A missing windowset or missing panel question leaves the count at 0. Then no Case
        ' matches and the panel code stays "-".
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
            Number_Wide = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
        End If
        a1 = 0
        b1 = 0


        lookupName = oTopWindow.SeriesName
        seriesName = "-"
        priceCode = "-"
        frameThicknessQuestion = "-"
        ' Despite the variable names, this value is a linear sum of width and height, e.g. 36 + 80
        ' = 116.
        d_overallSizePerLnrFt = oWindow.Width + oWindow.Height

        seriesName = lookupName
        d_unitOverallSizeSqFt = d_overallSizePerLnrFt
        UIscaleMax = 3
        Settings_Fractions = 2
        ' These two values serve only as exponents, 3 and 2, e.g. 116³ = 1560896 and 116² = 13456.
        d_sizeCubed = System.Math.Pow(d_unitOverallSizeSqFt, UIscaleMax)
        d_sizeSquared = System.Math.Pow(d_unitOverallSizeSqFt, Settings_Fractions)

        'Number of Panels Wide
        'DoubleHingedSingle, SDLT, AFA
        Select Case Number_Wide
            ' A single panel uses the SDLT code only when the hinging answer is SDLT. Every other
            ' single-panel hinging shares the 1WD code.
            Case 1
                If modelType <> "SDLT" Then
                    frameThicknessQuestion = "1WD"
                Else
                    frameThicknessQuestion = "SDLT"
                End If
            Case 2
                frameThicknessQuestion = "2WD"
            Case 3
                frameThicknessQuestion = "3WD"
            Case 4
                frameThicknessQuestion = "4WD"

        End Select

        priceCode = "UIcharge1"
        a1 = oTopWindow.LookupPricingAttr(seriesName, "1805", priceCode, frameThicknessQuestion, itemNumber)
        priceCode = "UIcharge2"
        b1 = oTopWindow.LookupPricingAttr(seriesName, "1805", priceCode, frameThicknessQuestion, itemNumber)
        priceCode = "UIcharge3"
        c1 = oTopWindow.LookupPricingAttr(seriesName, "1805", priceCode, frameThicknessQuestion, itemNumber)
        priceCode = "Adjustment"
        adj = oTopWindow.LookupPricingAttr(seriesName, "1805", priceCode, frameThicknessQuestion, itemNumber)
        ' The coefficients give price = a1·s³ + b1·s² + c1·s + adj, where s is width plus height.
        ' Any coefficient the lookup returns as 0 drops its term.
        actualPrice = a1 * d_sizeCubed + b1 * d_sizeSquared + c1 * d_overallSizePerLnrFt + adj

        ' The margin tier is picked by height in fixed steps, e.g. 80 gives Margin1, 86 Margin2,
        ' 96 Margin3, 105 Margin4 and 120 Margin5.
        If oWindow.Height < 84 Then
            priceCode = "Margin1"
        ElseIf oWindow.Height < 88 Then
            priceCode = "Margin2"
        ElseIf oWindow.Height < 100 Then
            priceCode = "Margin3"
        ElseIf oWindow.Height < 112 Then
            priceCode = "Margin4"
        Else
            priceCode = "Margin5"
        End If

        f_frameCostMarkupMargin = oTopWindow.LookupPricingAttr(seriesName, "1805", priceCode, frameThicknessQuestion, itemNumber)
        ' Dividing by (1 − margin) grosses the cost up, e.g. 1000 with a 0.2 margin becomes 1250.
        actualPrice = actualPrice / (1.0F - f_frameCostMarkupMargin)

        priceCode = "Discount"
        ' The discount is grossed up the same way but is read with "-" instead of the panel code,
        ' so it is the same for every panel count.
        f_frameCostMarkupDiscount = oTopWindow.LookupPricingAttr(seriesName, "1805", priceCode, "-", itemNumber)
        actualPrice = actualPrice / (1.0F - f_frameCostMarkupDiscount)

        'Oversized Pricing
        If (Q2 = "Oversized") Then
            Dim f_Oversized As Single
            f_Oversized = oTopWindow.LookupPricingAttr("Oversized", "1805", seriesName, "-", itemNumber)
            actualPrice = actualPrice + f_Oversized
        End If


        ' The 2 1/4" multiplier uses the panel code as its category and is not applied to the
        ' VistaLuxe Collection series.
        If (Q1 = "2 1/4""") And (seriesName <> "VistaLuxe Collection") Then
            Dim f_2_14_multiplier As Single
            f_2_14_multiplier = oTopWindow.LookupPricingAttr("214Multiplier", "1805", frameThicknessQuestion, "-", itemNumber)
            actualPrice = actualPrice * f_2_14_multiplier
        End If

        ' Classic Series applies one more factor, read with the panel code reset to "-".
        If seriesName = "Classic Series" Then
            priceCode = "Factor"
            frameThicknessQuestion = "-"
            f_frameCostMarkupFactor = oTopWindow.LookupPricingAttr(seriesName, "1805", priceCode, frameThicknessQuestion, itemNumber)
            actualPrice = actualPrice * f_frameCostMarkupFactor
        End If

        ' The final price is rounded in the up direction through the shared math helper before it
        ' is returned.
        actualPrice = SharedLibrary.MathHelpers.Round(actualPrice, 1, RoundDirection.roundUp)
        Return actualPrice

    End Function

#End Region

#End Region

End Class
