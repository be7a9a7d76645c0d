' Prices replacement component parts for a window unit, working from the unit's answers,
' product-type flags and rough-opening sizes. Dimensions in inches become lineal feet by dividing
' by 12, and a rate comes from LookupPricingAttr against the price book that GetPriceBookID picks
' for the unit's library object. Each result is rounded up to the next 0.05. The sash and
' weatherstrip functions then raise vinyl prices so the total across the first window set's group
' quantity reaches 10. The non-standard-size function adds several CustomValue results and scales
' the sum by a factor.
Imports WeltaRia
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class TaldaNix_2021 : Inherits VSAPKLibrary

#Region "Component Parts Pricing"

    ''' <summary>
    ''' Prices a custom-sized part as the component, no-FJ and species amounts added and scaled by a
    ''' factor, and returns 0 in every other case. Three things clear the qualifying flag: a unit
    ''' that is not custom sized, a standard round top with interior casing, or a zero component
    ''' price. A positive species charge skips the calculation entirely.
    ''' </summary>
    Private Function ComponentPartsNonStdSizePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        'NCP = Non-Custom Parts

        Dim bNCPStopsOperatorCover As Boolean,
        bNCPSashComponents As Boolean,
        bNCPFrameComponents As Boolean,
        bNCPIntCasing As Boolean,
        bNCPExtCasing As Boolean,
        bNCPExtensionJambs As Boolean,
        bNCPGlazingBead As Boolean,
        bNCPHardware As Boolean,
        bNCPWeatherstrip As Boolean,
        bNCPStdRoundTop As Boolean,
        bNCPVinyl As Boolean,
        bNCPSlidingDoor As Boolean,
        bNCPCustSize As Boolean,
        bNCPNotLessThanStd As Boolean

        Dim iLookupID As Integer

        Dim sNCPIndra2800 As String

        'Non-Custom Sized Common Grid Variables
        Dim fNCPGridWidth As Single,
        fNCPGridHeight As Single,
        fNCPGridPerFt3Sides As Single,
        fNCPGridPerFt4Sides As Single

        Dim fNCPComponentPrice As Single,
        fNCPHardwarePrice As Single,
        fNCPMullionPrice As Single

        Dim fNCPNoFJPrice As Single

        Dim fNCPSpeciesPrice As Single

        Dim fNCPPriceFactor As Single,
        fNCPBasePrice As Single,
        fNCPFinalPrice As Single

        Dim sNCPMISC As String,
        sNCPBaseAttr As String,
        sNCPFactorAttr As String,
        sNCPMultiplierProdType As String,
        sNCPMultiplierAttr As String

        fNCPFinalPrice = 0

        ' These start at zero so that any branch which skips a lookup leaves its term at 0 in the
        ' base sum.
        fNCPPriceFactor = 0
        fNCPComponentPrice = 0
        fNCPSpeciesPrice = 0
        fNCPNoFJPrice = 0
        fNCPBasePrice = 0
        fNCPMullionPrice = 0

        ' The price book ID is needed only for the factor lookup in the qualifying branch below.
        iLookupID = GetPriceBookID(oWindow.LibraryObject)

        ' Both strings go in as the two driver arguments of the factor lookup.
        sNCPBaseAttr = "-"
        sNCPFactorAttr = "-"

        sNCPMultiplierProdType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True, "")
        sNCPMultiplierAttr = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True, "")

        sNCPIndra2800 = "Yes"

        'NCP Finds Common Grid Heights and Widths
        fNCPGridWidth = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
        fNCPGridHeight = CSSharedFunctions.CustomValue("GetSMGOverallROHeight", oCommon, oWindow)

        'NCP will find out whether the grid has components on 3 sides or 4 sides
        fNCPGridPerFt3Sides = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt3Sides", oCommon, oWindow)
        fNCPGridPerFt4Sides = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt4Sides", oCommon, oWindow)

        fNCPHardwarePrice = 0

        'Boolean to check if common space components exist
        bNCPStopsOperatorCover = CC_IsComponentPartsStopsOperatorCover(oWindow)
        bNCPSashComponents = CC_IsComponentPartsSashComponents(oWindow)
        bNCPFrameComponents = CC_IsComponentPartsFrameComponents(oWindow)
        bNCPIntCasing = CC_IsComponentPartsIntCasing(oWindow)
        bNCPExtCasing = CC_IsComponentPartsExtCasing(oWindow)
        bNCPExtensionJambs = CC_IsComponentPartsExtensionJambs(oWindow)
        bNCPGlazingBead = CC_IsComponentPartsGlazingBead(oWindow)
        bNCPHardware = CC_IsComponentPartsHardware(oWindow)
        bNCPWeatherstrip = CC_IsComponentPartsWeatherstrip(oWindow)
        bNCPStdRoundTop = CC_IsStandardRoundTop(oWindow)
        bNCPVinyl = CC_IsVinyl(oWindow)
        bNCPSlidingDoor = CC_IsSlidingDoor(oWindow)
        ' The custom-size flag is the first of the disqualifiers applied to bNCPNotLessThanStd
        ' below.
        bNCPCustSize = CC_IsCustomSizeUnit(oWindow)

        ' This starts True, and each check after it can only clear it and never set it again, so
        ' the checks may run in any order with the same outcome.
        bNCPNotLessThanStd = True

        'If Windquest Series is not custom sized then component part will not be NCP
        If bNCPCustSize = False Then
            bNCPNotLessThanStd = False
        End If

        ' Only the first matching flag sets the price, so a part flagged as both casing
        ' and frame component takes the casing price.
        If bNCPStopsOperatorCover Then

            ' Stops/operator cover, exterior casing and interior casing all share the non-vinyl
            ' price name. Sash components, glazing bead, frame components and extension jambs each
            ' use their own.
            fNCPComponentPrice = CustomValue("ReturnComponentPartsNonVinylPrice", oCommon, oWindow)

        ElseIf bNCPSashComponents Then

            fNCPComponentPrice = CustomValue("ReturnComponentPartsSashComponentsPrice", oCommon, oWindow)

        ElseIf bNCPGlazingBead Then

            fNCPComponentPrice = CustomValue("ReturnComponentPartsGlazingBeadNonVinylPrice", oCommon, oWindow)

        ElseIf bNCPExtCasing Then

            fNCPComponentPrice = CustomValue("ReturnComponentPartsNonVinylPrice", oCommon, oWindow)
        ElseIf bNCPIntCasing Then

            fNCPComponentPrice = CustomValue("ReturnComponentPartsNonVinylPrice", oCommon, oWindow)
        ElseIf bNCPFrameComponents Then

            fNCPComponentPrice = CustomValue("ReturnComponentPartsFrameComponentsPrice", oCommon, oWindow)

        ElseIf bNCPExtensionJambs Then

            ' If none of these flags is set, the component price stays 0, and the zero check below
            ' then makes the function return 0.
            fNCPComponentPrice = CustomValue("ReturnComponentPartsXJMBPrice", oCommon, oWindow)

        End If

        'The StdRoundTop Boolean is meant to skip pricing out the original grid size and instead use the Round Top Grid Size for Extension Jamb Pricing. 
        If bNCPStdRoundTop = True And bNCPIntCasing = True Then

            ' Clearing the flag here makes a standard round-top unit with interior casing return
            ' 0, even when a casing price was found above.
            bNCPNotLessThanStd = False

        End If


        If fNCPComponentPrice = 0 Then

            ' A part with no priced component never reaches the factor step. With component 0 the
            ' result is 0 even when a no-FJ price exists.
            bNCPNotLessThanStd = False

        End If

        'This Custom Value is being used to see if a unit has a species charge
        fNCPSpeciesPrice = CustomValue("ReturnComponentPartsSpeciesPrice", oCommon, oWindow)

        If fNCPSpeciesPrice > 0 Then
            'If unit has a species then we do not need FJ and Species Price to be calculated, Indra was creating a problem
        Else
            ' The no-FJ amount is fetched only on this path, that is, only when the species charge
            ' is not positive.
            fNCPNoFJPrice = CustomValue("ReturnComponentPartsNoFJPrice", oCommon, oWindow)

            If bNCPNotLessThanStd = True Then

                ' The factor lookup uses the MISC attribute under product type 583, with "-" for
                ' both drivers. A factor of 0 makes the final price 0.
                sNCPMISC = "MISC"

                ' The species term can never raise the base here, because this branch runs only
                ' when that charge is zero or less.
                fNCPBasePrice = (fNCPComponentPrice + fNCPNoFJPrice + fNCPSpeciesPrice)

                'Hard wire attribute
                fNCPPriceFactor = oWindow.LookupPricingAttr(sNCPMISC, "583", sNCPBaseAttr, sNCPFactorAttr, iLookupID)

                ' Worked case: component 12.30 plus no-FJ 2.00 plus species 0 gives 14.30. With a
                ' factor of 1.37 that becomes 19.591.
                fNCPFinalPrice = (fNCPBasePrice) * fNCPPriceFactor

                ' Rounding up to the next 0.05 turns 19.591 into 19.60. A value already on a 0.05
                ' step, such as 21.45, stays as it is.
                fNCPFinalPrice = MathHelpers.Round(fNCPFinalPrice, 0.05, GeneralMath.RoundDirection.Up)

                Return fNCPFinalPrice

            End If
        End If

        ' Nothing converts to 0 for a Single. A unit with a species charge, a disqualified unit,
        ' or a zero component price therefore returns 0 from here.
        Return Nothing

    End Function

    ''' <summary>
    ''' Prices one sash component as a rate multiplied by a length in feet. The attribute and its
    ''' drivers come from a "|"-separated lookup string. Height is the default length, and the
    ''' attribute name or a sliding-door case can switch it to width, a per-piece count of 1, or an
    ''' inset length. Vinyl results are raised so the group's total reaches a minimum of 10.
    ''' </summary>
    Private Function ComponentPartsSashComponentsPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bSashVinyl As Boolean,
        bWindquest As Boolean,
        bSlidingDoor As Boolean,
        bIsTesting As Boolean,
        iLookupID As Integer

        Dim fSashComponentsPrice As Single = 0,
        fSashComponentsMultiplier As Single,
        fSashComponentsMultiplierHeight As Single,
        fSashComponentsMultiplierWidth As Single,
        fSashComponentsQty As Single,
        fSashComponentsCommSpcHeight As Single,
        fSashComponentsCommSpcWidth As Single

        Dim sComponentLookup As String,
        sSashComponentAttribute As String = "",
        sSashComponentProdTypeDriver As String = "-",
        sSashComponentAttrDriver As String = "-",
        sWhichPiece As String

        Dim sTSH() As String

        Dim sSeriesName As String

        sSeriesName = oWindow.SeriesName
        bSashVinyl = CC_IsVinyl(oWindow)
        bWindquest = CC_IsWindquest(oWindow)
        bSlidingDoor = CC_IsSlidingDoor(oWindow)
        bIsTesting = "False"

        ' This price book ID selects the table for both the vinyl and non-vinyl rate lookups
        ' below.
        iLookupID = GetPriceBookID(oWindow.LibraryObject)

        ' The string is split on "|" into attribute, product-type driver and attribute driver, in
        ' that order.
        sComponentLookup = CustomString("ReturnComponentLookup", oCommon, oWindow)

        sWhichPiece = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True, "")

        fSashComponentsMultiplierWidth = 0
        fSashComponentsMultiplier = 0

        ' The guards give these results. "Meeting Rail|A|B" fills all three values. "Meeting
        ' Rail|A" sets only the attribute and keeps both drivers at "-". A string with no "|"
        ' leaves the attribute empty.
        sTSH = Split(sComponentLookup, "|")

        If UBound(sTSH) > 0 Then sSashComponentAttribute = sTSH(0)
        If UBound(sTSH) > 1 Then sSashComponentProdTypeDriver = sTSH(1)
        If UBound(sTSH) >= 2 Then sSashComponentAttrDriver = sTSH(2)

        'Instead of trying to use ACI, find the "Quantity_Window_Units" variable from here instead (quantity node of unit)
        fSashComponentsQty = oWindow.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity

        ' Rough-opening sizes are in inches. The multipliers below convert them to feet.
        fSashComponentsCommSpcHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)
        fSashComponentsCommSpcWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)

        fSashComponentsMultiplierHeight = 0
        fSashComponentsMultiplierWidth = 0

        ' Height in feet is the default multiplier. For example, an 80-inch height gives 6.667.
        fSashComponentsMultiplierHeight = (fSashComponentsCommSpcHeight / 12)
        fSashComponentsMultiplierWidth = (fSashComponentsCommSpcWidth / 12)
        fSashComponentsMultiplier = fSashComponentsMultiplierHeight

        ' Meeting rail parts run across the sash, so they take the width in feet instead.
        If sSashComponentAttribute = "Meeting Rail" Or sSashComponentAttribute = "Meeting Rail Rebar" Then

            fSashComponentsMultiplier = fSashComponentsMultiplierWidth
        End If

        ' Interlock parts set to 1 are priced per piece, which overrides the width choice above.
        If sSashComponentAttribute = "Active Interlock" Or sSashComponentAttribute = "Fixed Interlock" Then

            fSashComponentsMultiplier = 1
        End If

        ' The inset sliding-door lengths apply only when no piece is chosen, the unit is a sliding
        ' door, and it is not vinyl. Otherwise the multiplier chosen above stands.
        If sWhichPiece = "" Then

            'Interlock, Active Meeting Stile Filler are Height Multiplers
            If bSlidingDoor = True And bSashVinyl = False Then
                If sSashComponentAttribute = "Interlock" Or sSashComponentAttribute = "Active Meeting Stile Filler" Then
                    ' An 80-inch height gives (80 - 0.5) / 12 = 6.625 ft.
                    fSashComponentsMultiplier = (fSashComponentsCommSpcHeight - 0.5) / 12

                ElseIf sSashComponentAttribute = "Stationary Head Bracket" Then
                    ' The head bracket spans half the inset width. A 72-inch width gives (71.5 /
                    ' 2) / 12 = 2.979 ft.
                    fSashComponentsMultiplier = ((fSashComponentsCommSpcWidth - 0.5) / 2) / 12

                ElseIf sSashComponentAttribute = "Panel Astragal" Or sSashComponentAttribute = "Astragal Margin Cover" Or sSashComponentAttribute = "Interlock Cover" Then
                    fSashComponentsMultiplier = (fSashComponentsCommSpcHeight - 0.5) / 12
                End If
            End If
        End If

        If bSashVinyl = True Then

            ' Vinyl rates come from product type 554, and the same multiplier is applied.
            fSashComponentsPrice = oWindow.LookupPricingAttr(sSashComponentAttribute, "554", sSashComponentProdTypeDriver, sSashComponentAttrDriver, iLookupID)

            fSashComponentsPrice = fSashComponentsPrice * fSashComponentsMultiplier

        Else

            ' Non-vinyl rates come from product type 576, and no minimum charge follows for them.
            fSashComponentsPrice = oWindow.LookupPricingAttr(sSashComponentAttribute, "576", sSashComponentProdTypeDriver, sSashComponentAttrDriver, iLookupID)

            fSashComponentsPrice = fSashComponentsPrice * fSashComponentsMultiplier

        End If

        'Puts the Final Price into 5 cent increments
        fSashComponentsPrice = MathHelpers.Round(fSashComponentsPrice, 0.05, GeneralMath.RoundDirection.Up)

        ' The vinyl minimum is applied after rounding. A quantity of 0 or less matches neither
        ' branch and leaves the price as it is.
        If bSashVinyl = True Then
            ' With a quantity of 1, a rounded price of 6.35 becomes 10.
            If fSashComponentsQty = 1 And fSashComponentsPrice < 10 Then
                fSashComponentsPrice = 10

            ElseIf fSashComponentsQty > 1 Then
                If fSashComponentsPrice * fSashComponentsQty < 10 Then
                    ' The minimum is spread per unit. With a quantity of 4 at 2.00, the total of 8
                    ' becomes 2.50 each. With a quantity of 3 the result is 3.333, which is not on
                    ' a 0.05 step.
                    fSashComponentsPrice = 10 / fSashComponentsQty
                End If
            End If
        End If

        ' The result is the per-unit price for one piece, not a total for the group.
        Return fSashComponentsPrice

    End Function

    ''' <summary>
    ''' Prices weatherstrip as lineal feet multiplied by a rate. Non-vinyl units work out feet by
    ''' product family (casement product, sliding door, folding door) and by the piece chosen. Vinyl
    ''' units work out feet from the rough opening, using a Latitude perimeter only for a complete
    ''' set. The rate attribute is the lineal bulk type for non-vinyl units, or a fixed code for
    ''' vinyl casement and awning units. The vinyl minimum of 10 applies as in the sash function.
    ''' </summary>
    Private Function ComponentPartsWeatherstripPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bSashVinyl As Boolean,
        bCasement As Boolean,
        bAwning As Boolean,
        bDoubleHung As Boolean,
        bSingleHung As Boolean,
        bDoubleSlider As Boolean,
        bSingleSlider As Boolean,
        bTripleSlider As Boolean,
        bPictureSlider As Boolean,
        bSlidingDoor As Boolean,
        bExtDoor As Boolean,
        bCasementProduct As Boolean,
        bImpactMissle As Boolean,
        bEnergyPerformance As Boolean,
        bFoldingDoor As Boolean,
        bFourUnit As Boolean,
        b3Unit As Boolean,
        bComponentPartsWeatherstrip As Boolean

        Dim iLookupID As Integer

        Dim fFinalPrice As Single = 0,
        fWeatherstripMultiplier As Single = 0,
        fWeatherstripLinealFeet As Single = 0,
        fWeatherstripGasketInInches As Single,
        fWeatherstripGasketInCommSpcW As Single,
        fWeatherstripGasketInCommSpcH As Single,
        fWeatherstripGasketInWidthInches As Single,
        fWeatherstripGasketInHeightInches As Single,
        fQty As Single

        Dim sSeries As String,
        sGasketAttr As String

        Dim vGasketAttribute As Object,
        vGasketAttrDriver As Object,
        vGasketProdTypeDriver As Object

        Dim sWindquestSeries As String,
        sPerformance As String,
        sWhichPiece As String,
        sLinealBulkType As String,
        sAwningHeadSadhHood As String

        sSeries = oWindow.SeriesName

        bSashVinyl = CC_IsVinyl(oWindow)
        bCasement = CC_IsCasement(oWindow)
        bAwning = CC_IsAwning(oWindow)
        bDoubleHung = CC_IsDoubleHung(oWindow)
        bSingleHung = CC_IsSingleHung(oWindow)
        bDoubleSlider = CC_IsDoubleSlider(oWindow)
        bSingleSlider = CC_IsSingleSlider(oWindow)
        bTripleSlider = CC_IsTripleSlider(oWindow)
        bPictureSlider = CC_IsPictureSlider(oWindow)
        bSlidingDoor = CC_IsSlidingDoor(oWindow)
        bExtDoor = CC_IsExteriorDoor(oWindow)
        bCasementProduct = CC_IsCasementProduct(oWindow)

        bFoldingDoor = CC_IsFoldingDoorOrWindow(oWindow)
        bFourUnit = CC_IsFourWide(oWindow)
        b3Unit = CC_IsThreeWide(oWindow)

        bComponentPartsWeatherstrip = CC_IsComponentPartsWeatherstrip(oWindow)

        iLookupID = GetPriceBookID(oWindow.LibraryObject)

        sWindquestSeries = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", False, "")
        ' The weatherstrip type is read from both Component Part and Replacement Component Part.
        ' The casement and folding-door branches accept it from either one.
        sGasketAttr = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True, "")
        sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Performance", True, "")
        sWhichPiece = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True, "")
        sLinealBulkType = GetQuestionCurrentBackEndValue(oWindow, "Lineal-Bulk Parts", "Type of Weatherstrip", True, "")
        sAwningHeadSadhHood = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part", True, "")

        ' These are the defaults for the rate lookup. Vinyl units that are neither casement nor
        ' awning keep the empty attribute.
        vGasketAttribute = ""
        vGasketProdTypeDriver = "-"
        vGasketAttrDriver = "-"

        ' The quantity comes from the first window set's group and is used only for the vinyl
        ' minimum.
        fQty = oWindow.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity

        bImpactMissle = False

        bEnergyPerformance = False

        If sSeries = "Windquest Series" Then

            'Finds out if the window or door is Impact Missle-D (vExt)
            If sPerformance.Contains("Impact Missile D") Or sPerformance.Contains("Hurricane Zone") Then
                bImpactMissle = True

                'Finds out if the window or door is Energy Performance (vExt)
            ElseIf sPerformance.Contains("Energy Performance") Then
                bEnergyPerformance = True
            End If
        End If

        ' The rough opening feeds the Latitude perimeter, every inset length below and the vinyl
        ' single-side lengths.
        fWeatherstripGasketInCommSpcW = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)
        fWeatherstripGasketInCommSpcH = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oWindow)

        ' This value is used only by a vinyl complete set, so it stays 0 except for Latitude
        ' Series vinyl.
        fWeatherstripGasketInInches = 0

        ' Only Latitude Series vinyl gets a length here. Any other vinyl series keeps 0, so
        ' a complete set with a quantity of 1 or more is priced at the minimum charge alone. Casement, awning
        ' and doors take the full perimeter: 36 x 48 gives (36 + 48) * 2 / 12 = 14 ft. Hung
        ' units take two widths and one height (36 x 48 gives 10 ft), and sliders take two
        ' heights and one width.
        If bSashVinyl = True Then

            If sSeries = "Latitude Series" Then

                If bCasement = True Or bAwning = True Or bExtDoor Or bSlidingDoor Then

                    fWeatherstripGasketInInches = ((fWeatherstripGasketInCommSpcW + fWeatherstripGasketInCommSpcH) * 2) / 12

                    'If product is DH or SH
                ElseIf bDoubleHung Or bSingleHung Then

                    fWeatherstripGasketInInches = (((fWeatherstripGasketInCommSpcW * 2) + (fWeatherstripGasketInCommSpcH / 2 * 2))) / 12

                    'If product is Double Slider or Single Slider
                ElseIf bDoubleSlider Or bSingleSlider Then

                    ' A 36 x 48 slider gives (96 + 36) / 12 = 11 ft.
                    fWeatherstripGasketInInches = (((fWeatherstripGasketInCommSpcH * 2) + (fWeatherstripGasketInCommSpcW / 2 * 2))) / 12

                End If
            End If
        End If

        If bSashVinyl = False Then
            If bCasementProduct = True Then

                ' Casement-product frame weatherstrip is measured from the unit's own width and
                ' height, not from the rough opening.
                If sGasketAttr = "Frame Weatherstrip" Or sAwningHeadSadhHood = "Frame Weatherstrip" Then

                    If sWhichPiece = "Sill" Or sWhichPiece = "Head" Then

                        'Multiplied by '12' because the weatherstrip is being priced by the lineal foot
                        fWeatherstripLinealFeet = (oWindow.Width) / 12

                    ElseIf sWhichPiece = "Head and Sides" Then

                        ' "Head and Sides" must match exactly. A 36 x 48 unit gives (36 + 96) / 12
                        ' = 11 ft.
                        fWeatherstripLinealFeet = ((oWindow.Width) + (oWindow.Height * 2)) / 12

                    ElseIf sWhichPiece = "Complete Set" Then

                        ' A 36 x 48 unit gives (36 + 48) * 2 / 12 = 14 ft.
                        fWeatherstripLinealFeet = (oWindow.Width + oWindow.Height) * 2 / 12

                    End If

                ElseIf sGasketAttr = "Sash Weatherstrip" Or sAwningHeadSadhHood = "Sash Weatherstrip" Then

                    ' Sash weatherstrip takes half an inch off each side before the perimeter. A
                    ' 36 x 48 unit gives (35.5 + 47.5) * 2 / 12 = 13.833 ft.
                    fWeatherstripLinealFeet = (((fWeatherstripGasketInCommSpcW - 0.5) + (fWeatherstripGasketInCommSpcH - (0.5))) * 2) / 12

                End If

            ElseIf bSlidingDoor = True Then

                If sGasketAttr = "Frame Weatherstrip" Or sAwningHeadSadhHood = "Frame Weatherstrip" Then

                    If sWhichPiece = "Head" Then

                        'Multiplied by '12' because the weatherstrip is being priced by the lineal foot
                        'NW-7970. Divided by 2 because we need to divide the common space in half before multiplying by 16opc
                        If bFourUnit = False Then

                            ' For a door that is not four wide, the inset head is halved. A
                            ' 72-inch width gives 71.5 / 2 / 12 = 2.979 ft.
                            fWeatherstripLinealFeet = (((fWeatherstripGasketInCommSpcW - 0.5) / 2) / 12)

                        ElseIf bFourUnit = True Then

                            ' For a four-wide door the inset head is quartered, so 72 inches gives
                            ' 1.490 ft.
                            fWeatherstripLinealFeet = (((fWeatherstripGasketInCommSpcW - 0.5) / 4) / 12)

                        End If

                    ElseIf sWhichPiece = "Head and Side" Then

                        ' This string is "Head and Side", without the final s, unlike the casement
                        ' case. The height term is added after the head share.
                        If bFourUnit = False Then

                            fWeatherstripLinealFeet = (((fWeatherstripGasketInCommSpcW - 0.5) / 2) / 12)

                        ElseIf bFourUnit = True Then

                            fWeatherstripLinealFeet = (((fWeatherstripGasketInCommSpcW - 0.5) / 4) / 12)

                        End If

                        'Finding the common space height, subtracting half an inch, dividing by '12' then adding that to the final number
                        fWeatherstripLinealFeet = (fWeatherstripLinealFeet) + (((fWeatherstripGasketInCommSpcH) - (0.5)) / 12)

                    ElseIf sWhichPiece = "Side" Then

                        ' A side is the inset height alone. An 80-inch opening gives 6.625 ft.
                        fWeatherstripLinealFeet = (((fWeatherstripGasketInCommSpcH - 0.5) / 12))

                    ElseIf sWhichPiece = "Sill" Then

                        ' A sill takes the full inset width, not a halved or quartered share.
                        fWeatherstripLinealFeet = (((fWeatherstripGasketInCommSpcW - 0.5) / 12))

                    End If

                ElseIf sGasketAttr = "Sash Weatherstrip" Then

                    ' Sliding-door sash weatherstrip checks only the Component Part answer, not
                    ' the replacement answer.
                    fWeatherstripLinealFeet = (((fWeatherstripGasketInCommSpcH) - (0.5)) / 12)

                End If

            ElseIf bFoldingDoor = True Then

                If sGasketAttr = "Sash Weatherstrip" Or sAwningHeadSadhHood = "Sash Weatherstrip" Then

                    ' Folding-door sash weatherstrip is the inset height. This check comes before
                    ' any bulk-type test.
                    fWeatherstripLinealFeet = ((fWeatherstripGasketInCommSpcH) - (0.5)) / 12

                ElseIf sLinealBulkType.Contains("B5188") Or sLinealBulkType.Contains("B5089") Or sLinealBulkType.Contains("B5325") Then

                    ' Contains matches these codes anywhere in the bulk-type answer. Any of them
                    ' is priced on the unit width alone.
                    fWeatherstripLinealFeet = ((oWindow.Width) / 12)

                ElseIf sLinealBulkType.Contains("B5054") Then

                    If sWhichPiece = "Head" Then

                        fWeatherstripLinealFeet = (oWindow.Width) / 12

                    ElseIf sWhichPiece = "Side" Or sWhichPiece = "Left" Or sWhichPiece = "Right" Then

                        fWeatherstripLinealFeet = (oWindow.Height) / 12

                    ElseIf sWhichPiece = "Complete Set" Then

                        ' This complete set counts one width and two heights, with no sill. A 36 x
                        ' 48 unit gives 11 ft.
                        fWeatherstripLinealFeet = ((oWindow.Width) + (oWindow.Height * 2)) / 12

                    End If
                End If
            End If
        End If

        ' These are the rough-opening width and height in feet. Vinyl single-side pieces use them
        ' below.
        fWeatherstripGasketInWidthInches = fWeatherstripGasketInCommSpcW / 12

        fWeatherstripGasketInHeightInches = fWeatherstripGasketInCommSpcH / 12

        'New build for slider and folding door(Latitude) and entry door (Models EX, EXW).
        If bSashVinyl = True Then

            ' For vinyl units this block sets the lineal feet, since the non-vinyl branches above
            ' never ran. A piece name not listed leaves the feet at 0.
            If sWhichPiece = "Complete Set" Then

                ' The complete-set length is the Latitude perimeter worked out above. It is 0 for
                ' any other vinyl series.
                fWeatherstripLinealFeet = fWeatherstripGasketInInches

            ElseIf sWhichPiece = "Top" Or sWhichPiece = "Head" Or sWhichPiece = "Sill" Or sWhichPiece = "Bottom" Then

                fWeatherstripLinealFeet = fWeatherstripGasketInWidthInches

            ElseIf sWhichPiece = "Left" Or sWhichPiece = "Right" Then

                ' Left and right pieces take the rough-opening height. A 48-inch height gives 4
                ' ft.
                fWeatherstripLinealFeet = fWeatherstripGasketInHeightInches

            End If
        End If

        If bSashVinyl = True Then

            If bCasement = True Or bAwning = True Then

                If sSeries = "Latitude Series" Then
                    ' Vinyl casement and awning units use a fixed gasket code that depends only on
                    ' whether the series is Latitude.
                    vGasketAttribute = "VC-91010"
                Else : vGasketAttribute = "VCQ-91024"
                End If
            End If
        End If

        If bSashVinyl = False Then

            'Replacement parts and weatherstrip being added on for Non-vinyl.
            vGasketAttribute = sLinealBulkType

            ' For non-vinyl units the bulk-type answer itself becomes the rate attribute under
            ' product type 576, with both drivers at "-".
            fWeatherstripMultiplier = oWindow.LookupPricingAttr(vGasketAttribute, "576", vGasketProdTypeDriver, vGasketAttrDriver, iLookupID)

        Else
            ' Vinyl rates come from product type 549. Vinyl types other than casement and awning
            ' look up an empty attribute.
            fWeatherstripMultiplier = oWindow.LookupPricingAttr(vGasketAttribute, "549", vGasketProdTypeDriver, vGasketAttrDriver, iLookupID)
        End If

        If bSashVinyl = True Then

            ' Vinyl pricing uses the lineal feet worked out per piece, as non-vinyl does.
            fFinalPrice = fWeatherstripLinealFeet * fWeatherstripMultiplier

        ElseIf bSashVinyl = False Then

            fFinalPrice = fWeatherstripLinealFeet * fWeatherstripMultiplier

        End If

        'Puts the Final Price into 5 cent increments
        fFinalPrice = MathHelpers.Round(fFinalPrice, 0.05, GeneralMath.RoundDirection.Up)

        ' This is the same vinyl minimum as for sash components. A quantity of 5 with a rounded
        ' price of 1.20 gives a total of 6, so the price becomes 2.00 each.
        If bSashVinyl = True Then

            If fQty = 1 And fFinalPrice < 10 Then
                fFinalPrice = 10

            ElseIf fQty > 1 Then

                If fFinalPrice * fQty < 10 Then
                    fFinalPrice = 10 / fQty
                End If
            End If
        End If

        ' The result is a per-unit price. A non-vinyl part whose piece or type matches no branch
        ' returns 0 after rounding.
        Return fFinalPrice

    End Function

#End Region 'Component Parts Pricing

End Class  'TaldaNix_2021
