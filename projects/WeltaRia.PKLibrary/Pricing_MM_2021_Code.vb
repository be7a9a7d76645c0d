' Prices two glass options for one glass sub-unit of a window: the glazing bead and the laminate
' color or glass tint. Both functions first climb the ParentWindow links to the top-level window.
' From that root they take the price book ID, the question answers and the product-type flags, and
' they read rough-opening or sash sizes through CSSharedFunctions.CustomValue. Those sizes become
' a length in feet or an area in square feet, which is multiplied by a rate from
' oGlassSU.LookupPricingAttr and rounded to the nearest 0.05. When no pricing branch applies, the
' Single result stays at its default of 0.
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports TormeVex.GeneralMath
Partial Public Class Pricing_MM_2021
	Inherits VSAPKLibrary
	
	''' <summary>
	''' Returns the glazing bead price for oGlassSU. A price is computed only when the sub-unit has
	''' included glass, or when the root is vinyl and a loose frame; otherwise the function returns
	''' 0. Later If blocks can overwrite or add to what earlier blocks assigned, so the order of the
	''' blocks below decides the final price.
	''' </summary>
	Private Function GlazingBeadPrice(ByVal oCommon As VSACommon, ByVal oGlassSU As ParadigmPlus.Window) As Single
		Dim sVista, sExtColor, sPerformance, sRightSashHand As String
		Dim bCC_IsVinyl, bCC_IsCasement, bCC_IsAwning, bCC_IsDblSlider, bCC_IsSglSlider, bCC_IsDblHungStudio, bCC_IsSglHungStudio, bCC_IsDblHungTransom, bCC_IsSglHungTransom, bCC_IsDblHung, bCC_IsSglHung As Boolean
		Dim bCC_IsCasementTransomPicture, bCC_IsExteriorDoor, bCC_IsSlidingDoor, bCC_IsSwingDoorTransom, bCC_IsLooseFrame As Boolean
		Dim bCC_IsSubUnitAll, bCC_IsTripleSlider, bCC_IsPictureSlider, bCC_IsCornerSection, bCC_IsSlidingDoorTransom, bCC_IsSubUnitTop As Boolean
		Dim bCC_IsSubUnitLeft, bCC_IsSubUnitRight, bCC_IsSubUnitBottom, bWindquestSeries, bLatitudeSeries As Boolean
		Dim sRoughOpeningSize, sRoughOpeningWidth, sRoughOpeningHeight As Single
		Dim bCC_IsSubUnitIncludedGlass As Boolean
		Dim sExteriorCoating As String
		Dim oParentWindow As ParadigmPlus.Window
		Dim iPriceBookID As Integer
		Dim bPictureSliderCenterLeftSubUnit As Boolean

		'Boolean to denote if Sub-unit has Included Glass.
		'Any price attributes associated with the Included Glass Sub-unit should only be calculated if the Glass Sub-unit is included on an order.
		' If the current sub-unit is not inlcuded in an order, the glass subunit price attributes should not be calculated

        oParentWindow = oGlassSU
		' Walks up to the outermost window, because the product-type flags, the question answers
		' and the rough-opening sizes are all read from the root and not from the glass sub-unit.
		While Not oParentWindow.ParentWindow Is Nothing
			oParentWindow = oParentWindow.ParentWindow
		End While
		
		' The price book is chosen by the root window's library object, and the same ID is passed
		' to every rate lookup below.
		iPriceBookID = GetPriceBookID(oParentWindow.LibraryObject)
		sVista = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Glazing Bead", True, "")
		sPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Performance", "Performance", True, "")
		sExtColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Color", True, "")
		sExteriorCoating = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Exterior Coating", True, "")
		' This fixed "Yes" is passed as the first key of every LookupPricingAttr call in this
		' function.
		sRightSashHand = "Yes"
		bCC_IsVinyl = CSSharedFunctions.CC_IsVinyl(oParentWindow)
		bCC_IsCasement = CSSharedFunctions.CC_IsCasement(oParentWindow)
		bCC_IsAwning = CSSharedFunctions.CC_IsAwning(oParentWindow)
		bCC_IsCasementTransomPicture = CSSharedFunctions.CC_IsCasementTransomPicture(oParentWindow)
		bCC_IsDblSlider = CSSharedFunctions.CC_IsDoubleSlider(oParentWindow)
		bCC_IsSglSlider = CSSharedFunctions.CC_IsSingleSlider(oParentWindow)
		bCC_IsDblHungStudio = CSSharedFunctions.CC_IsDoubleHungStudio(oParentWindow)
		bCC_IsSglHungStudio = CSSharedFunctions.CC_IsSingleHungStudio(oParentWindow)
		bCC_IsDblHungTransom = CSSharedFunctions.CC_IsDoubleHungTransom(oParentWindow)
		bCC_IsSglHungTransom = CSSharedFunctions.CC_IsSingleHungTransom(oParentWindow)
		bCC_IsDblHung = CSSharedFunctions.CC_IsDoubleHung(oParentWindow)
		bCC_IsSglHung = CSSharedFunctions.CC_IsSingleHung(oParentWindow)
		bCC_IsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oParentWindow)
		bCC_IsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(oParentWindow)
		bCC_IsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oParentWindow)
		bCC_IsSwingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oParentWindow)
		bCC_IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oParentWindow)
		bCC_IsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oParentWindow)
		bCC_IsCornerSection = CSSharedFunctions.CC_IsCornerSection(oParentWindow)
		bCC_IsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oParentWindow)
		bCC_IsSubUnitAll = CSSharedFunctions.CC_IsSUAll(oParentWindow)
		bCC_IsSubUnitLeft = CSSharedFunctions.CC_IsSULeft(oParentWindow)
		bCC_IsSubUnitRight = CSSharedFunctions.CC_IsSURight(oParentWindow)
		bCC_IsSubUnitTop = CSSharedFunctions.CC_IsSUTop(oParentWindow)
		bCC_IsSubUnitBottom = CSSharedFunctions.CC_IsSUBottom(oParentWindow)
		bPictureSliderCenterLeftSubUnit = False
		' For a triple or picture slider, only the sub-unit at index 1 of the root's SubUnits is
		' flagged. That flag selects the larger bead length in the Latitude formulas below.
		If (bCC_IsTripleSlider Or bCC_IsPictureSlider) And oParentWindow.SubUnits.Count > 1 Then
			If oParentWindow.SubUnits(1) Is oGlassSU Then
				bPictureSliderCenterLeftSubUnit = True
			End If
		End If
		
		bWindquestSeries = False
		If oParentWindow.SeriesName = "Windquest Series" Then bWindquestSeries = True
		bLatitudeSeries = False
		If oParentWindow.SeriesName = "Latitude Series" Then bLatitudeSeries = True

        Dim GlazeSquare4, GlazeAngle4, GlazePropeller4 As Boolean
		GlazeSquare4 = False
		GlazeAngle4 = False
		GlazePropeller4 = False

        ' Only the shape of the first glass entry is checked. Square glass sets no extra charge,
        ' the listed curved or angled shapes count as propeller, and any other shape counts as
        ' angle, which later adds the 531 rate.
        If oGlassSU.glass(0).GlassShape = WindowTypes.Square Then
            GlazeSquare4 = True
        ElseIf oGlassSU.glass(0).GlassShape = WindowTypes.Circle Or
        oGlassSU.glass(0).GlassShape = WindowTypes.Gothic Or
        oGlassSU.glass(0).GlassShape = WindowTypes.Octagon Or
        oGlassSU.glass(0).GlassShape = WindowTypes.Radius Or
        oGlassSU.glass(0).GlassShape = WindowTypes.Arch Or
        oGlassSU.glass(0).GlassShape = WindowTypes.Trapezoid Or
        oGlassSU.glass(0).GlassShape = WindowTypes.TwoSidedRadius Or
        oGlassSU.glass(0).GlassShape = WindowTypes.TrapezoidRadius Or
        oGlassSU.glass(0).GlassShape = WindowTypes.CircleDome Or
        oGlassSU.glass(0).GlassShape = WindowTypes.DoubleRadius Or
        oGlassSU.glass(0).GlassShape = WindowTypes.Diamond Or
        oGlassSU.glass(0).GlassShape = WindowTypes.QuarterRound Then
            GlazePropeller4 = True ' Propeller Catches all others - Quarter Round could use own calculation when necessary
        Else
            GlazeAngle4 = True
        End If

        ' NT & IGU units - use included glass subunit pricing
        bCC_IsSubUnitIncludedGlass = CSSharedFunctions.CC_IsSubUnitIncludedGlass(oGlassSU)
        ' Rough-opening sizes are read only inside this block, so both functions' other paths
        ' never call the CustomValue lookups.
        If ((bCC_IsSubUnitIncludedGlass) Or (bCC_IsVinyl And bCC_IsLooseFrame)) Then
            sRoughOpeningWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oParentWindow)
            sRoughOpeningHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oParentWindow)
            sRoughOpeningSize = 0.0F
            If bLatitudeSeries Then
                If bCC_IsCasement Or bCC_IsAwning Or bCC_IsCasementTransomPicture Or bCC_IsDblHungStudio Or bCC_IsDblHungTransom Or
            bCC_IsSglHungStudio Or bCC_IsSglHungTransom Or bCC_IsExteriorDoor Or bCC_IsSwingDoorTransom Or bCC_IsSlidingDoor Or bCC_IsSlidingDoorTransom Then
                    ' This is the full perimeter in feet. For example, a 36 by 48 opening gives
                    ' (36+48)*2/12 = 14 feet.
                    sRoughOpeningSize = (sRoughOpeningWidth + sRoughOpeningHeight) * 2.0F / 12.0F
                ElseIf bCC_IsDblHung Or bCC_IsSglHung Then
                    ' Here the height term height/2*2 equals the height, so a 36 by 48 opening
                    ' gives (72+48)/12 = 10 feet.
                    sRoughOpeningSize = (sRoughOpeningWidth * 2.0F + sRoughOpeningHeight / 2.0F * 2.0F) / 12.0F
                ElseIf bCC_IsDblSlider Or bCC_IsSglSlider Then
                    ' A 36 by 48 slider gives (96+36)/12 = 11 feet.
                    sRoughOpeningSize = (sRoughOpeningHeight * 2.0F + sRoughOpeningWidth / 2.0F * 2.0F) / 12.0F
                ElseIf (bCC_IsTripleSlider Or bCC_IsPictureSlider) And bPictureSliderCenterLeftSubUnit Then
                    ' The flagged sub-unit takes half the width: a 36 by 48 unit gives (36+96)/12
                    ' = 11 feet.
                    sRoughOpeningSize = (sRoughOpeningWidth / 4.0F * 2.0F * 2.0F + sRoughOpeningHeight * 2.0F) / 12.0F
                ElseIf (bCC_IsTripleSlider Or bCC_IsPictureSlider) And Not bPictureSliderCenterLeftSubUnit Then
                    ' The other slider sub-units take a quarter of the width: a 36 by 48 unit
                    ' gives (18+96)/12 = 9.5 feet.
                    sRoughOpeningSize = (sRoughOpeningWidth / 4.0F * 2.0F + sRoughOpeningHeight * 2.0F) / 12.0F
                End If
            End If

            If bLatitudeSeries Then
                If bCC_IsCasement Or bCC_IsAwning Or bCC_IsCasementTransomPicture Or bCC_IsDblHungStudio Or bCC_IsDblHungTransom Or
            bCC_IsSglHungStudio Or bCC_IsSglHungTransom Or bCC_IsExteriorDoor Or bCC_IsSwingDoorTransom Or bCC_IsSlidingDoor Or bCC_IsSlidingDoorTransom Then
                    ' Every Latitude branch multiplies the length by the same 526 rate. For
                    ' example, 14 feet at a rate of 1.23 gives 17.22, which rounds to 17.20.
                    GlazingBeadPrice = CSng(Round(sRoughOpeningSize * oGlassSU.LookupPricingAttr(sRightSashHand, "526", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))

                ElseIf bCC_IsDblHung Or bCC_IsSglHung Then
                    GlazingBeadPrice = CSng(Round(sRoughOpeningSize * oGlassSU.LookupPricingAttr(sRightSashHand, "526", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))

                ElseIf bCC_IsDblSlider Or bCC_IsSglSlider Then
                    GlazingBeadPrice = CSng(Round(sRoughOpeningSize * oGlassSU.LookupPricingAttr(sRightSashHand, "526", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))

                ElseIf (bCC_IsTripleSlider Or bCC_IsPictureSlider) And bPictureSliderCenterLeftSubUnit Then
                    GlazingBeadPrice = CSng(Round(sRoughOpeningSize * oGlassSU.LookupPricingAttr(sRightSashHand, "526", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))

                ElseIf (bCC_IsTripleSlider Or bCC_IsPictureSlider) And Not bPictureSliderCenterLeftSubUnit Then
                    GlazingBeadPrice = CSng(Round(sRoughOpeningSize * oGlassSU.LookupPricingAttr(sRightSashHand, "526", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))
                End If

                ' Pricing according to Products
                If sExteriorCoating = "Yes" Then
                    ' The coating charge is added on top of the bead price. It uses the same
                    ' length with the 530 rate and is rounded separately before the sum.
                    GlazingBeadPrice = CSng(GlazingBeadPrice + Round(sRoughOpeningSize * oGlassSU.LookupPricingAttr(sRightSashHand, "530", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))
                End If
            ElseIf bWindquestSeries Then
                ' And binds tighter than Or here, so a sliding door takes this branch whatever its
                ' performance answer is. The other listed types need an answer containing "Impact"
                ' or "Hurricane Zone".
                If (bCC_IsCasement Or bCC_IsAwning Or bCC_IsCasementTransomPicture Or bCC_IsDblHungStudio _
                        Or bCC_IsDblHungTransom Or bCC_IsSglHungStudio Or _
                        bCC_IsSglHungTransom) And (sPerformance.Contains("Impact") _
                        Or sPerformance.Contains("Hurricane Zone")) Or bCC_IsSlidingDoor Then

                    ' The full perimeter in feet is priced at the 527 rate. A 36 by 48 opening
                    ' gives 14 feet times that rate.
                    GlazingBeadPrice = CSng(Round((sRoughOpeningWidth + sRoughOpeningHeight) * 2.0F / 12.0F * oGlassSU.LookupPricingAttr(sRightSashHand, "527", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))

                ElseIf (bCC_IsCasement Or bCC_IsAwning Or bCC_IsCasementTransomPicture Or bCC_IsDblHungStudio Or bCC_IsDblHungTransom Or bCC_IsSglHungStudio Or bCC_IsSglHungTransom) And sPerformance.Contains("Energy Performance") Then

                    ' This case has the same perimeter as the impact branch but is priced at the
                    ' 528 rate. A type whose performance answer contains neither phrase gets no
                    ' price from this chain.
                    GlazingBeadPrice = CSng(Round((sRoughOpeningWidth + sRoughOpeningHeight) * 2.0F / 12.0F * oGlassSU.LookupPricingAttr(sRightSashHand, "528", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))
                ElseIf bCC_IsDblHung Then
                    ' The width alone is priced at the 527 rate, and width plus height is priced
                    ' at the 529 rate. A 36 by 48 double hung gives 3 feet at 527 plus 7 feet at
                    ' 529, rounded once as a sum.
                    GlazingBeadPrice = CSng(Round(sRoughOpeningWidth / 12.0F * oGlassSU.LookupPricingAttr(sRightSashHand, "527", "-", "-", iPriceBookID) + (sRoughOpeningWidth + sRoughOpeningHeight / 2.0F * 2.0F) / 12.0F * oGlassSU.LookupPricingAttr(sRightSashHand, "529", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))
                End If

                ' Pricing according to Products

                ' Single Hung

                ' Bottom Sashes Glass Sub-unit. - 527, 529
                If (bCC_IsSglHung And (bCC_IsSubUnitBottom Or bCC_IsSubUnitAll) And (oGlassSU.SubUnitName = "Lower Glass")) Then
                    GlazingBeadPrice = CSng(Round(sRoughOpeningWidth / 12.0F * oGlassSU.LookupPricingAttr(sRightSashHand, "527", "-", "-", iPriceBookID) + (sRoughOpeningWidth + sRoughOpeningHeight / 2.0F * 2.0F) / 12.0F * oGlassSU.LookupPricingAttr(sRightSashHand, "529", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))
                End If

                ' Single Hung Bead Changes - Upper Glass Subunit uses 529 only
                If ((bCC_IsSglHung) And (bCC_IsSubUnitTop Or bCC_IsSubUnitAll) And (oGlassSU.SubUnitName = "Upper Glass")) Then
                    ' The upper sash uses only the 529 rate over twice the width plus the height.
                    ' A 36 by 48 unit gives (72+48)/12 = 10 feet.
                    GlazingBeadPrice = CSng(Round((sRoughOpeningWidth * 2.0F + sRoughOpeningHeight / 2.0F * 2.0F) / 12.0F * oGlassSU.LookupPricingAttr(sRightSashHand, "529", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))
                End If

                ' Single Sliders

                ' Left Glass Sub-unit - Glazing bead price is half the width with no extra length
                If ((bCC_IsSglSlider) And (bCC_IsSubUnitLeft Or bCC_IsSubUnitAll) And (oGlassSU.SubUnitName = "Left Glass")) Then
                    ' For a 36 by 48 unit this gives 48/12 = 4 feet at 527, plus (48+36)/12 = 7
                    ' feet at 529.
                    GlazingBeadPrice = CSng(Round(sRoughOpeningHeight / 12.0F * oGlassSU.LookupPricingAttr(sRightSashHand, "527", "-", "-", iPriceBookID) + (sRoughOpeningHeight + sRoughOpeningWidth / 2.0F * 2.0F) / 12.0F * oGlassSU.LookupPricingAttr(sRightSashHand, "529", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))
                End If

                ' Right Glass Sub-unit - Glazing bead price is double the height with no extra length
                If ((bCC_IsSglSlider) And (bCC_IsSubUnitRight Or bCC_IsSubUnitAll) And (oGlassSU.SubUnitName = "Right Glass")) Then
                    ' For a 36 by 48 unit this gives (96+36)/12 = 11 feet, all priced at 529.
                    GlazingBeadPrice = CSng(Round((sRoughOpeningHeight * 2.0F + sRoughOpeningWidth / 2.0F * 2.0F) / 12.0F * oGlassSU.LookupPricingAttr(sRightSashHand, "529", "-", "-", iPriceBookID), 0.05, RoundDirection.Nearest))
                End If

            End If

            ' This flat charge is added unrounded to whatever was assigned above, and it also
            ' applies in the series that set no bead price.
            If GlazeAngle4 Then
                GlazingBeadPrice = GlazingBeadPrice + oGlassSU.LookupPricingAttr(sRightSashHand, "531", "-", "-", iPriceBookID)
            End If

            ' An exterior door corner section whose bead answer is "Square (S4S)" replaces the
            ' whole computed price, coating and angle charge included, with a single rate from
            ' DataAccess.
            If ((bCC_IsExteriorDoor) And (bCC_IsCornerSection)) Then
                If (sVista = "Square (S4S)") Then
                    GlazingBeadPrice = DataAccess.LookupPricingAttr("Bead", "636", "-", "-", iPriceBookID)
                End If
            End If

        End If
    End Function
	
	''' <summary>
	''' Returns the laminate color or tint price for one glass sub-unit. It works out the square
	''' feet of glass for that sub-unit, then prices the area at the 550 rate, which is keyed by the
	''' selected tint.
	''' </summary>
	Private Function GlassLaminateColorPrice(ByVal oCommon As VSACommon, ByVal oGlassSU As ParadigmPlus.Window) As Single
		Dim iPriceBookID As Integer
		Dim oParentWindow As ParadigmPlus.Window
		Dim bCC_IsVinyl, bCC_IsDblHung, bCC_IsDblSlider, bCC_IsSglSlider, bCC_IsSglHung, bCC_IsTripleSlider, bCC_IsPictureSlider, bCC_IsSlidingDoor, bCC_IsDblHungBay As Boolean
		Dim bTripleSliderCenterFixeSubUnit As Boolean
		Dim sGlazingBeadType, sOperateGlass, sCenterPicture As String
		Dim sRoughOpeningWidth, sRoughOpeningHeight, sTopSashOSMWidth, sTopSashOSMHeight, sBottomSashOSMWidth, sBottomSashOSMHeight, sFlankerSashOSMWidth, sFlankerSashOSMHeight, sCenterSashOSMWidth, sCenterSashOSMHeight As Single
		Dim sGlassLaminatePrice, sTotalSQFtOfGlass, sSashSplit As Single
		Dim bWindquestSeries As Boolean

		sGlassLaminatePrice = 0.0F
		sTotalSQFtOfGlass = 0.0F
		' Init
		oParentWindow = oGlassSU
		While Not oParentWindow.ParentWindow Is Nothing
			oParentWindow = oParentWindow.ParentWindow
		End While
		
		iPriceBookID = GetPriceBookID(oParentWindow.LibraryObject)
		' The tint answer is read from the glass sub-unit itself, so each sub-unit can carry its
		' own choice. The other answers come from the root window.
		sOperateGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Laminate Color / Glass Tint", True, "")
		sCenterPicture = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Center Picture", True, "")
		bCC_IsVinyl = CSSharedFunctions.CC_IsVinyl(oParentWindow)
		bCC_IsDblHung = CSSharedFunctions.CC_IsDoubleHung(oParentWindow)
		bCC_IsSglHung = CSSharedFunctions.CC_IsSingleHung(oParentWindow)
		bCC_IsDblSlider = CSSharedFunctions.CC_IsDoubleSlider(oParentWindow)
		bCC_IsSglSlider = CSSharedFunctions.CC_IsSingleSlider(oParentWindow)
		bCC_IsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oParentWindow)
		bCC_IsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(oParentWindow)
		bCC_IsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oParentWindow)
		bCC_IsDblHungBay = CSSharedFunctions.CC_IsDoubleHungBay(oParentWindow)
		 ' Init Triple Slider
		bTripleSliderCenterFixeSubUnit = False
		' The flag is set only for a standard configuration with a center picture, where the root
		' is at index 1 of its windowset's Windows and is a double hung bay.
		If oParentWindow.ProductConfiguration = ProductConfigurations.Standard And sCenterPicture = "Yes" Then
			If oParentWindow.ParentWindowset.Windows(1) Is oParentWindow Then
				If bCC_IsDblHungBay Then bTripleSliderCenterFixeSubUnit = True
			End If
		End If
		
		sRoughOpeningWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oParentWindow)
		sRoughOpeningHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, oParentWindow)
		sTopSashOSMWidth = 0.0F
		sTopSashOSMHeight = 0.0F
		sBottomSashOSMWidth = 0.0F
		sBottomSashOSMHeight = 0.0F
		' And binds tighter than Or, so the Not test limits only the bay case. Double hung and
		' single hung windows always read the four sash sizes.
		If bCC_IsDblHung Or bCC_IsSglHung Or bCC_IsDblHungBay And Not bTripleSliderCenterFixeSubUnit Then
			sTopSashOSMWidth = CSSharedFunctions.CustomValue("CalculateTopSashOSMWidth", oCommon, oParentWindow)
			sTopSashOSMHeight = CSSharedFunctions.CustomValue("CalculateTopSashOSMHeight", oCommon, oParentWindow)
			sBottomSashOSMWidth = CSSharedFunctions.CustomValue("CalculateBottomSashOSMWidth", oCommon, oParentWindow)
			sBottomSashOSMHeight = CSSharedFunctions.CustomValue("CalculateBottomSashOSMHeight", oCommon, oParentWindow)
		End If
		
		sFlankerSashOSMWidth = 0.0F
		sFlankerSashOSMHeight = 0.0F
		sCenterSashOSMWidth = 0.0F
		sCenterSashOSMHeight = 0.0F
		' The flanker and center sash sizes are read only for slider types, and they stay 0 for
		' every other type.
		If bCC_IsPictureSlider Or bCC_IsTripleSlider Or bCC_IsDblSlider Or bCC_IsSglSlider Then
			sFlankerSashOSMWidth = CSSharedFunctions.CustomValue("CalculateFlankerSashOSMWidth", oCommon, oParentWindow)
			sFlankerSashOSMHeight = CSSharedFunctions.CustomValue("CalculateFlankerSashOSMHeight", oCommon, oParentWindow)
			sCenterSashOSMWidth = CSSharedFunctions.CustomValue("CalculateCenterSashOSMWidth", oCommon, oParentWindow)
			sCenterSashOSMHeight = CSSharedFunctions.CustomValue("CalculateCenterSashOSMHeight", oCommon, oParentWindow)
		End If
		
		bWindquestSeries = False
		If (oGlassSU.SeriesName = "Heritage Series" Or oGlassSU.SeriesName = "Ultra Series" Or oGlassSU.SeriesName = "Classic Series") Then bWindquestSeries = True
		sGlazingBeadType = "KVW"
		sSashSplit = 0.0F
		' The "Sash Split" dimension is optional. When it is absent, the split stays 0, which
		' sends triple and picture sliders to the ≤ 0.25 branches.
		If (Not oParentWindow.Dimensions("Sash Split") Is Nothing) Then
			sSashSplit = oParentWindow.Dimensions("Sash Split").Value
		End If
		
		If bCC_IsVinyl Then
			' The rough-opening area in square feet: a 36 by 48 opening gives 36*48/144 = 12.
			sTotalSQFtOfGlass = sRoughOpeningWidth * sRoughOpeningHeight / 144.0F
			' Each hung sash is priced on half of the opening, so the upper or lower glass of a 36
			' by 48 unit counts as 6 square feet.
			If (bCC_IsDblHung Or bCC_IsSglHung Or bCC_IsDblHungBay) And (oGlassSU.SubUnitName = "Upper Glass") Then
				sTotalSQFtOfGlass = sTotalSQFtOfGlass / 2.0F
			End If
			If (bCC_IsDblHung Or bCC_IsSglHung Or bCC_IsDblHungBay) And (oGlassSU.SubUnitName = "Lower Glass") Then
				sTotalSQFtOfGlass = sTotalSQFtOfGlass / 2.0F
			End If
			If (bCC_IsSglSlider Or bCC_IsDblSlider) Then
				sTotalSQFtOfGlass = sTotalSQFtOfGlass / 2.0F
			End If
			' This block replaces the area taken from the rough opening. When the split is at most
			' 0.25, the center glass uses the center sash size and the others use the flanker
			' size. A larger split sends every sub-unit to the center sash size.
			If (bCC_IsTripleSlider Or bCC_IsPictureSlider) Then
				If sSashSplit <= 0.25 And Not oGlassSU.SubUnitName = "Center Glass" Then
					' The area is rounded to 0.01 square feet before pricing. For example, a 20 by
					' 30 flanker gives 600/144 = 4.1667, which rounds to 4.17.
					sTotalSQFtOfGlass = CSng(Round(sFlankerSashOSMWidth * sFlankerSashOSMHeight / 144.0F, 0.01, RoundDirection.Nearest))
				ElseIf sSashSplit <= 0.25 And oGlassSU.SubUnitName = "Center Glass" Then
					sTotalSQFtOfGlass = CSng(Round(sCenterSashOSMWidth * sCenterSashOSMHeight / 144.0F, 0.01, RoundDirection.Nearest))
				ElseIf sSashSplit > 0.25 Then
					sTotalSQFtOfGlass = CSng(Round(sCenterSashOSMWidth * sCenterSashOSMHeight / 144.0F, 0.01, RoundDirection.Nearest))
				End If
			End If
			' This is set last, so it overrides the earlier vinyl areas when those flags are also
			' true. A 72 by 80 door counts as 36*80/144 = 20 square feet.
			If (bCC_IsSlidingDoor) Then
				sTotalSQFtOfGlass = sRoughOpeningWidth / 2.0F * sRoughOpeningHeight / 144.0F
			End If
		End If
		
		' "Clear" or no answer costs nothing. A non-vinyl unit with a tint gets 0 as well, because
		' its area was never set above 0.
		If sOperateGlass = "Clear" Or sOperateGlass = "" Then
			sGlassLaminatePrice = 0.0F
		Else
			' The area times the 550 rate is looked up with the fixed "KVW" key and the tint
			' answer, then rounded to the nearest 0.05.
			sGlassLaminatePrice = CSng(Round(sTotalSQFtOfGlass * oGlassSU.LookupPricingAttr(sGlazingBeadType, "550", sOperateGlass, "-", iPriceBookID), 0.05, RoundDirection.Nearest))
		End If
		
		GlassLaminateColorPrice = sGlassLaminatePrice
	End Function
End Class
