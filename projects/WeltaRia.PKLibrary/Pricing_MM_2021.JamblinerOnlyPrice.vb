' Prices jambliner, beige vinyl and interior vinyl laminate add-ons for one window as part of the
' pricing class. Each function reads the window's type flags from CSSharedFunctions and its
' question answers, then walks a first-match If/ElseIf chain to pick one price lookup, so branch
' order decides which table prices a window that meets several conditions. Many results multiply a
' looked-up rate by a dimension divided by 12 and pass it to the rounding helper with a 0.05 step.
' Every function reads its price book ID from GetPriceBookID(oWindow.LibraryObject) before any
' lookup and returns 0 when no branch matches. Option Strict Off lets lookup and custom-value
' results convert implicitly into Single.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia
Imports WeltaRia.Data
Imports WeltaRia.DataAccessInterface
Imports WindowClassLibrary

Partial Public Class Pricing_MM_2021
	Inherits VSAPKLibrary

#Region " Jamblinerd"
	''' <summary>
	''' Returns the jambliner-only kit price for oWindow. Units whose nominal size is not
	''' "Oversized" go through a chain keyed on the hung, sash-kit, sliding, model and balance
	''' answers, and oversized units go through a shorter chain. The result is then halved for
	''' single-side or top/bottom sub-units. When no branch matches, the price stays at its starting
	''' value of 0.
	''' </summary>
	Private Function JamblinerOnlyPrice(oCommon As VSACommon, oWindow As Window) As System.Single


		Dim dResult As WeltaRia.Data.PricingReturnCodes

		Dim JamblinerKitPrice As Single = 0
		Dim Description As String
		Dim QueryString As String
		Dim Shape As String
		Dim OverallSize As String
		Dim JamblinerType As String
		Dim QuantityNeeded As String
		Dim QuestionHingedSash As String
		Dim WindowHeight As Single
		Dim WindowWidth As Single
		Dim HingedSash As Single = 0


		Dim DoubleHungJambliner As Boolean
		Dim SingleHungJambliner As Boolean
		Dim SashKit As Boolean
		Dim CustomSize As Boolean
		Dim DoubleSliding As Boolean
		Dim TripleSliding As Boolean
		Dim FS As Boolean
		Dim SingleSliding As Boolean
		Dim CasementAwning As Boolean
		Dim PictureSliding As Boolean
		Dim QuadSliding As Boolean

		Dim SubUnitType As String
		Dim ForWhichSubUnit As String
		Dim NominalSize As String
		Dim QuestionGrilleStyle As String
		Dim StackedLiteCfgStyle As String
		Dim JamblinerNeededType As String
		Dim QuestionSubUnitLocation As String
		Dim setLocation As String
		Dim h As String
		Dim w As String

		Dim PriceBookID As Integer = 0
		PriceBookID = GetPriceBookID(oWindow.LibraryObject)
		'FNs for QueryStrings
		DoubleHungJambliner = CSSharedFunctions.CC_IsDoubleHung(oWindow)
		SingleHungJambliner = CSSharedFunctions.CC_IsSingleHung(oWindow)
		SashKit = CSSharedFunctions.CC_IsSashKit(oWindow)
		CustomSize = CSSharedFunctions.CC_IsCustomSizeUnit(oWindow)
		DoubleSliding = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
		TripleSliding = CSSharedFunctions.CC_IsTripleSlider(oWindow)
		FS = CSSharedFunctions.CC_IsFieldService(oWindow)
		SingleSliding = CSSharedFunctions.CC_IsSingleSliding(oWindow)
		' The sliding branches near the end test DoubleSliding, SingleSliding and CasementAwning
		' together, and TripleSliding, QuadSliding and PictureSliding together. CasementAwning and
		' PictureSliding hold the results of CC_IsDoubleSliding and CC_IsTripleSliding.
		CasementAwning = CSSharedFunctions.CC_IsDoubleSliding(oWindow)
		PictureSliding = CSSharedFunctions.CC_IsTripleSliding(oWindow)
		QuadSliding = CSSharedFunctions.CC_IsQuadSliding(oWindow)

		SubUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")
		ForWhichSubUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "For Which Sub Unit", True, "")
		NominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
		StackedLiteCfgStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

		' This value is the fixed first key for every lookup below that passes it; nothing in this
		' function changes it.
		JamblinerNeededType = "Yes"
		QuestionSubUnitLocation = ""


		' Field-service units take their location text from "For Which Sub Unit", and all others
		' from "Sub Unit Type". Every balance test below and the halving at the end read this one
		' string.
		If FS Then
			QuestionSubUnitLocation = ForWhichSubUnit
		Else
			QuestionSubUnitLocation = SubUnitType
		End If
		' The "w/ Balances" and "w/o Balances" tests never overlap, because "w/o Balances" does
		' not contain the text "w/ Balances". Branch order matters here: a Magnum sash kit whose
		' location contains "w/ Balances" is caught by the Magnum dimension lookup before the
		' sash-kit Magnum branch is reached.
		If NominalSize <> "Oversized" Then
			' Hung units of the Traditional, Sterling or XL Sterling models with balances are
			' priced from a width-by-height table. This branch is tested before the sash-kit
			' branch, so a unit flagged as both hung and sash kit that meets the model and balance
			' conditions is priced here.
			If (DoubleHungJambliner Or SingleHungJambliner) And (StackedLiteCfgStyle = "Traditional" Or StackedLiteCfgStyle = "Sterling" Or StackedLiteCfgStyle = "XL Sterling") And QuestionSubUnitLocation.Contains("w/ Balances") Then
				JamblinerKitPrice = DataAccess.LookupPricingDim("JamblinerPricesDH 2017", "0", oWindow.Width, oWindow.Height, dResult, PriceBookID)
				' Sterling and XL Sterling add a flat attribute price keyed "519" on top of the
				' table price. Traditional gets the table price alone.
				If StackedLiteCfgStyle = "Sterling" Or StackedLiteCfgStyle = "XL Sterling" Then
					HingedSash = DataAccess.LookupPricingAttr(JamblinerNeededType, "519", "-", "-", PriceBookID)
					JamblinerKitPrice = JamblinerKitPrice + HingedSash
				End If
			ElseIf SashKit And (StackedLiteCfgStyle = "Traditional" Or StackedLiteCfgStyle = "Sterling" Or StackedLiteCfgStyle = "XL Sterling") And QuestionSubUnitLocation.Contains("w/ Balances") Then
				' Sash kits use a height-only dimension lookup under key "63", with 0 passed as
				' the width.
				JamblinerKitPrice = DataAccess.LookupPricingDim("-", "63", 0, oWindow.Height, dResult, PriceBookID)
				If StackedLiteCfgStyle = "Sterling" Or StackedLiteCfgStyle = "XL Sterling" Then
					HingedSash = DataAccess.LookupPricingAttr(JamblinerNeededType, "519", "-", "-", PriceBookID)
					JamblinerKitPrice = JamblinerKitPrice + HingedSash
				End If
			ElseIf StackedLiteCfgStyle = "Magnum" And QuestionSubUnitLocation.Contains("w/ Balances") Then
				' Magnum units with balances and every non-oversized Majesta unit use the same
				' height-only lookup under key "64".
				JamblinerKitPrice = DataAccess.LookupPricingDim(JamblinerNeededType, "64", 0, oWindow.Height, dResult, PriceBookID)
			ElseIf SashKit And StackedLiteCfgStyle = "Magnum" Then
				' A Magnum sash kit without "w/ Balances" adds 3.125 to the height before scaling
				' the "517" rate, and doubles the rounded result. Example: a height of 56.875
				' becomes 60, and 60 / 12 = 5; at a rate of 3 that gives 15, doubled to 30.
				WindowHeight = oWindow.Height + 3.125
				JamblinerKitPrice = DataAccess.LookupPricingAttr(JamblinerNeededType, "517", "-", "-", PriceBookID)
				JamblinerKitPrice = SharedLibrary.MathHelpers.Round((WindowHeight / 12 * JamblinerKitPrice), 0.05, GeneralMath.RoundDirection.Nearest) * 2
			ElseIf StackedLiteCfgStyle = "Majesta" Then
				JamblinerKitPrice = DataAccess.LookupPricingDim(JamblinerNeededType, "64", 0, oWindow.Height, dResult, PriceBookID)
			ElseIf StackedLiteCfgStyle = "Traditional" And QuestionSubUnitLocation.Contains("w/o Balances") Then
				' Traditional units without balances take a rate from the "Jambliner Only Per Ft
				' 2017" attribute table. The rate is scaled by height / 12 and doubled after
				' rounding, as in the Magnum branch that follows.
				JamblinerKitPrice = DataAccess.LookupPricingAttr("Jambliner Only Per Ft 2017", "0", JamblinerNeededType, "", PriceBookID)
				JamblinerKitPrice = SharedLibrary.MathHelpers.Round((oWindow.Height / 12 * JamblinerKitPrice), 0.05, GeneralMath.RoundDirection.Nearest) * 2
			ElseIf StackedLiteCfgStyle = "Magnum" And QuestionSubUnitLocation.Contains("w/o Balances") Then
				JamblinerKitPrice = DataAccess.LookupPricingAttr(JamblinerNeededType, "517", "-", "-", PriceBookID)
				JamblinerKitPrice = SharedLibrary.MathHelpers.Round((oWindow.Height / 12 * JamblinerKitPrice), 0.05, GeneralMath.RoundDirection.Nearest) * 2
			ElseIf (StackedLiteCfgStyle = "Sterling" Or StackedLiteCfgStyle = "XL Sterling") And QuestionSubUnitLocation.Contains("w/o Balances") Then
				JamblinerKitPrice = DataAccess.LookupPricingAttr(JamblinerNeededType, "518", "-", "-", PriceBookID)
				' Unlike the Traditional and Magnum branches above, the Sterling result is not
				' doubled. Example: a height of 48 at a rate of 2.5 gives 48 / 12 × 2.5 = 10.
				JamblinerKitPrice = SharedLibrary.MathHelpers.Round((oWindow.Height / 12 * JamblinerKitPrice), 0.05, GeneralMath.RoundDirection.Nearest)
			ElseIf DoubleSliding Or SingleSliding Or CasementAwning Then
				' Sliding units reach these width-by-height tables only when no model branch above
				' matched. A slider that meets an earlier model condition is priced by that branch
				' instead.
				JamblinerKitPrice = DataAccess.LookupPricingDim("JamblinerPricesSL 2017", "0", oWindow.Width, oWindow.Height, dResult, PriceBookID)
			ElseIf TripleSliding Or QuadSliding Or PictureSliding Then
				JamblinerKitPrice = DataAccess.LookupPricingDim("JamblinerPricesTSL 2017", "0", oWindow.Width, oWindow.Height, dResult, PriceBookID)
			End If
		ElseIf NominalSize = "Oversized" And StackedLiteCfgStyle = "Traditional" Then
			' Oversized Traditional units take a rate from the oversized table, keyed by the
			' nominal size itself; the rate is scaled by height / 12 and is not doubled. The
			' ElseIfs after this one run only for oversized units of other models.
			JamblinerKitPrice = DataAccess.LookupPricingAttr("DH Sash Kit Oversized Jambliner 2017", "0", NominalSize, "", PriceBookID)
			JamblinerKitPrice = SharedLibrary.MathHelpers.Round((oWindow.Height / 12 * JamblinerKitPrice), 0.05, GeneralMath.RoundDirection.Nearest)
		ElseIf StackedLiteCfgStyle = "Magnum" And QuestionSubUnitLocation.Contains("w/ Balances") Then
			' Oversized Magnum units use key "516" with balances and key "517" without. The "517"
			' key is the same as in the non-oversized branches, but here the result is not
			' doubled.
			JamblinerKitPrice = DataAccess.LookupPricingAttr(JamblinerNeededType, "516", "-", "-", PriceBookID)
			JamblinerKitPrice = SharedLibrary.MathHelpers.Round((oWindow.Height / 12 * JamblinerKitPrice), 0.05, GeneralMath.RoundDirection.Nearest)
		ElseIf StackedLiteCfgStyle = "Magnum" And QuestionSubUnitLocation.Contains("w/o Balances") Then
			JamblinerKitPrice = DataAccess.LookupPricingAttr(JamblinerNeededType, "517", "-", "-", PriceBookID)
			JamblinerKitPrice = SharedLibrary.MathHelpers.Round((oWindow.Height / 12 * JamblinerKitPrice), 0.05, GeneralMath.RoundDirection.Nearest)
		ElseIf (StackedLiteCfgStyle = "Sterling" Or StackedLiteCfgStyle = "XL Sterling") And QuestionSubUnitLocation.Contains("w/o Balances") Then
			JamblinerKitPrice = DataAccess.LookupPricingAttr(JamblinerNeededType, "518", "-", "-", PriceBookID)
			JamblinerKitPrice = SharedLibrary.MathHelpers.Round((oWindow.Height / 12 * JamblinerKitPrice), 0.05, GeneralMath.RoundDirection.Nearest)
		ElseIf (StackedLiteCfgStyle = "Sterling" Or StackedLiteCfgStyle = "XL Sterling") And QuestionSubUnitLocation.Contains("w/ Balances") Then
			' Oversized Sterling and XL Sterling units with balances use the same "518" rate as
			' those without. The flat "519" price is added after rounding, so it is not part of
			' the rounded amount.
			JamblinerKitPrice = DataAccess.LookupPricingAttr(JamblinerNeededType, "518", "-", "-", PriceBookID)
			JamblinerKitPrice = SharedLibrary.MathHelpers.Round((oWindow.Height / 12 * JamblinerKitPrice), 0.05, GeneralMath.RoundDirection.Nearest)
			If StackedLiteCfgStyle = "Sterling" Or StackedLiteCfgStyle = "XL Sterling" Then
				HingedSash = DataAccess.LookupPricingAttr(JamblinerNeededType, "519", "-", "-", PriceBookID)
				JamblinerKitPrice = JamblinerKitPrice + HingedSash
			End If
		End If

		' Single-side pieces pay half the kit price: any location containing "Left" or "Right", or
		' exactly "Top" or "Bottom". The halving runs after every branch, including the added
		' "519" price. Example: a kit priced 40 for a location containing "Left" returns 20.
		If QuestionSubUnitLocation.Contains("Left") Or QuestionSubUnitLocation.Contains("Right") Or QuestionSubUnitLocation = "Top" Or QuestionSubUnitLocation = "Bottom" Then JamblinerKitPrice = JamblinerKitPrice / 2
		JamblinerOnlyPrice = JamblinerKitPrice
	End Function

	''' <summary>
	''' Returns a flat extra-jambliner charge from the "572" attribute for sash-kit or
	''' loose-jambliner units, and 0 for all others. It is the only lookup here made through oCommon
	''' instead of DataAccess, and the window's size does not affect it.
	''' </summary>
	Private Function ExtendedJamblinerPrice(oCommon As VSACommon, oWindow As Window) As System.Single

		Dim dResult As WeltaRia.Data.PricingReturnCodes

		Dim AddJamblinerCost As Single = 0
		Dim Description As String
		Dim QueryString As String
		Dim Shape As String
		Dim OverallSize As String
		Dim JamblinerType As String
		Dim QuantityNeeded As String
		Dim JamblinerNeededType As String = "Yes"

		Dim SashKit As Boolean
		Dim LooseJambliner As Boolean
		Dim CustomSize As Boolean
		Dim PriceBookID As Integer = 0
		PriceBookID = GetPriceBookID(oWindow.LibraryObject)

		SashKit = CSSharedFunctions.CC_IsSashKit(oWindow)
		LooseJambliner = CSSharedFunctions.CC_IsLooseJambliner(oWindow)

		If SashKit Or LooseJambliner Then

			AddJamblinerCost = oCommon.LookupPricingAttr(JamblinerNeededType, "572", "-", "-", PriceBookID)


		End If
		ExtendedJamblinerPrice = AddJamblinerCost
	End Function

#End Region

#Region " Beige Vinyl Add"


	''' <summary>
	''' Returns the beige vinyl add price. The series picks the family of tables: Latitude first,
	''' then Windquest impact units, then any non-impact unit of any other series, which is priced
	''' from the Windquest Non Impact tables. Non-Latitude impact units outside Windquest match none
	''' of these and return 0. Within each family the shape, and then the product-type flags, choose
	''' one table, looked up by nominal size and for some tables by product type.
	''' </summary>
	Private Function BeigeVinylPrice(oCommon As VSACommon, oWindow As Window) As System.Single


		Dim QuestionNominalSize As String
		Dim ProductType As String
		Dim Height As String
		Dim CaseInterior As Boolean
		Dim CasementAwning As Boolean
		Dim CasementAwningTransom As Boolean
		Dim CaseInts As Boolean
		Dim BasementJustNo As Boolean
		Dim NoCaseInts As Boolean
		Dim VertiWeld As Boolean
		Dim CaseBay As Boolean
		Dim CaseBow As Boolean

		Dim VinylColor As String

		Dim SlidingCst As Boolean
		Dim SlidingPict As Boolean
		Dim SlidingDH As Boolean
		Dim SlidingDH2 As Boolean
		Dim SlidingSL As Boolean
		Dim SlidingSlH As Boolean
		Dim SlidingSlH2 As Boolean
		Dim SlidingDHT As Boolean
		Dim SlidingSLHT As Boolean
		Dim SlidingPICTr As Boolean
		Dim SlidingDoorTransom As Boolean
		Dim SlidingDr As Boolean
		Dim StandDoor As Boolean
		Dim SlidingDrT As Boolean
		Dim ExPanel As Boolean
		Dim XDr As Boolean 'this is for Windquest and Latitude exterior door
		Dim XDrT As Boolean
		Dim BasementJustYes As Boolean
		Dim CustomSize As Boolean
		Dim QuestionShape As Boolean
		Dim QuestionShapeOct As Boolean
		Dim QuestionShapeRadius As Boolean
		Dim QuestionFrenchHinged As Boolean

		Dim PriceMultiplied As Single
		Dim QuestionNumberofWoodFrames As String
		Dim QuestionHinging As String
		Dim QuestionPerformance As String
		Dim QuestionCenterPict As String
		Dim QuestionOverrideType As String
		Dim ShapeValue As String

		Dim Impact As Boolean
		Dim QueryString As String


		Dim PriceBookID As Integer = 0
		PriceBookID = GetPriceBookID(oWindow.LibraryObject)




		CaseInterior = CSSharedFunctions.CC_IsCasement(oWindow)
		CasementAwning = CSSharedFunctions.CC_IsAwning(oWindow)
		CasementAwningTransom = CSSharedFunctions.CC_IsCasementAwningPicture(oWindow)
		CaseInts = CSSharedFunctions.CC_IsCasementAwningTransom(oWindow)
		VertiWeld = CSSharedFunctions.CC_IsCasementBay(oWindow)
		CaseBay = CSSharedFunctions.CC_IsCasementBow(oWindow)
		SlidingDH = CSSharedFunctions.CC_IsDoubleHung(oWindow)
		SlidingDH2 = CSSharedFunctions.CC_IsDoubleHungBay(oWindow)
		' VB names are case-insensitive, so SlidingSLH2 used below is this same flag, set from
		' CC_IsSingleHung.
		SlidingSlH2 = CSSharedFunctions.CC_IsSingleHung(oWindow)
		SlidingCst = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
		SlidingDr = CSSharedFunctions.CC_IsSingleSlider(oWindow)
		SlidingDHT = CSSharedFunctions.CC_IsDoubleHungStudio(oWindow)
		SlidingSLHT = CSSharedFunctions.CC_IsSingleHungStudio(oWindow)
		SlidingDrT = CSSharedFunctions.CC_IsDoubleHungTransom(oWindow)
		SlidingPICTr = CSSharedFunctions.CC_IsSingleHungTransom(oWindow)
		SlidingSlH = CSSharedFunctions.CC_IsPictureSlider(oWindow)
		SlidingSL = CSSharedFunctions.CC_IsTripleSlider(oWindow)
		SlidingPict = CSSharedFunctions.CC_IsSlidingDoor(oWindow)
		SlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oWindow)
		XDrT = CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)

		XDr = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
		BasementJustNo = CSSharedFunctions.CC_IsBasement(oWindow)
		CustomSize = CSSharedFunctions.CC_IsCustomSizeUnit(oWindow)
		QuestionShape = CSSharedFunctions.CC_IsRectangle(oWindow)
		QuestionShapeOct = CSSharedFunctions.CC_IsOctagon(oWindow)
		QuestionShapeRadius = CSSharedFunctions.CC_IsStandardRoundTop(oWindow)
		QuestionFrenchHinged = CSSharedFunctions.CC_IsFrenchHinged(oWindow)


		Impact = CSSharedFunctions.CC_IsImpact(oWindow)

		QuestionNominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
		QuestionHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
		QuestionPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
		QuestionCenterPict = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "")
		ProductType = CStr(oWindow.ProductType)
		QuestionOverrideType = CStr(oWindow.BaseProductType)
		ShapeValue = CStr(oWindow.Shape)

		Dim WindQuest As Boolean
		' The series is matched on the exact series-name text; any other text leaves both series
		' flags False.
		If oWindow.SeriesName = "Windquest Series" Then
			WindQuest = True
		Else
			WindQuest = False
		End If
		Dim LatitudeSeries As Boolean
		If oWindow.SeriesName = "Latitude Series" Then
			LatitudeSeries = True
		Else
			LatitudeSeries = False
		End If

		Dim LatitudeFieldService As Boolean = False
		Dim LatitudeQuestFSCasePict As Boolean = False
		' AndAlso means the parent window set is read only for AWWP window units whose
		' center-picture answer is "Yes". The window must be the very object held at Windows(1) of
		' that set, compared by reference with Is. LatitudeFieldService is used later to move a
		' VertiWeld unit from the CS-AW table to the CSP table.
		If oWindow.ProductConfiguration = ProductConfigurations.AWWPWindowUnit AndAlso
		   QuestionCenterPict = "Yes" AndAlso oWindow.ParentWindowset.Windows(1) Is oWindow Then
			If VertiWeld Then
				LatitudeFieldService = True
			Else
				LatitudeQuestFSCasePict = True

			End If
		End If

		Dim WindowHeight As Single = oWindow.Height
		Dim WindowWidth As Single = oWindow.Width
		Dim LostImpactDHorSH As Boolean = False
		' A Windquest impact single-hung unit wider than 42 or taller than 72 is kept out of the
		' impact DH-SH-SL table. Example: a width of 44 with a height of 60 sets the flag, so that
		' unit is priced only if a later branch matches. A 40 by 72 unit does not set it, because
		' 72 is not greater than 72.
		If (WindQuest = True And Impact = True) AndAlso (SlidingSLH2 = True And (WindowWidth > 42 Or WindowHeight > 72)) Then LostImpactDHorSH = True
		Dim description As String
		Dim product As String
		Dim shape As String

		Dim TotalCost As Single = 0
		Dim beigevinyl As Boolean = False

		Dim VinylCost As Single = 0
		Dim decimalNewHeight As Single
		Dim decimalNewWidth As Single

		' Latitude units are split by shape: rectangles first, then standard round tops, then
		' octagons. Any other shape keeps a cost of 0.
		If LatitudeSeries = True Then
			If QuestionShape Then  'square unit
				' VertiWeld units go to CS-AW only when LatitudeFieldService is False. When it is
				' True they fall through to the CSP table in the next branch.
				If CaseInterior = True Or CasementAwning = True Or (VertiWeld = True And LatitudeFieldService = False) Or CaseBay = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude CS-AW", "0", QuestionNominalSize, ProductType, PriceBookID)
				ElseIf CasementAwningTransom = True Or CaseInts = True Or (VertiWeld = True And LatitudeFieldService = True) Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude CSP", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf (SlidingDH = True Or SlidingSLH2 = True Or SlidingDr = True Or SlidingCst = True) Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude DH-SH-SL", "0", QuestionNominalSize, ProductType, PriceBookID)
				ElseIf (SlidingDHT = True Or SlidingSLHT = True) Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude DHS", "0", QuestionNominalSize, QuestionOverrideType, PriceBookID)
				ElseIf SlidingDrT = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude DHT", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingPICTr = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude SHT", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingSlH = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude PSL", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingSL = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude TSL", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingPict = True And CustomSize = False Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude SP", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingDoorTransom = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude SPT", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf XDr = True And QuestionFrenchHinged = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude French XD", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf XDr = True And QuestionFrenchHinged = False And QuestionHinging <> "SDLT" Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude Non French XD", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf XDr = True And QuestionHinging = "SDLT" Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude Sdlt XD", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf XDrT = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude XDT", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf BasementJustNo = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude Basement", "0", QuestionNominalSize, "", PriceBookID)
				End If
			ElseIf QuestionShapeRadius = True Then
				If CaseInts = True Or XDrT = True Or SlidingDoorTransom = True Then
					' The third key joins the nominal size and the product type with "||", and the
					' shape value is the fourth key, so this table is keyed on all three.
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude Radius CS-XD-SP", "0", QuestionNominalSize & "||" & ProductType, ShapeValue, PriceBookID)
				ElseIf SlidingDrT = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude Radius DHT", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingPICTr = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude Radius SHT", "0", QuestionNominalSize, "", PriceBookID)
				End If

			ElseIf QuestionShapeOct = True Then
				If SlidingDrT = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude DH Octagon", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingPICTr = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Latitude SH Octagon", "0", QuestionNominalSize, "", PriceBookID)
				End If
			End If

		ElseIf WindQuest = True And Impact = True Then
			' Circle and gothic round tops are priced together with rectangles here. Round tops
			' matched only by QuestionShapeRadius use the radius table below.
			If QuestionShape Or oWindow.Shape = WindowTypes.uswRoundTopCircle Or oWindow.Shape = WindowTypes.uswRoundTopGothic Then
				' CasementAwning units whose performance answer contains "Energy Performance" are
				' priced from the Non Impact CS-AW table. CaseInterior units stay on the impact
				' table whatever the performance answer is.
				If CaseInterior = True Or (CasementAwning = True And Not QuestionPerformance.Contains("Energy Performance")) Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Impact CS-AW", "0", QuestionNominalSize, ProductType, PriceBookID)
				ElseIf CasementAwning = True And QuestionPerformance.Contains("Energy Performance") Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Non Impact CS-AW", "0", QuestionNominalSize, ProductType, PriceBookID)
				ElseIf CasementAwningTransom = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Impact CSP", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingDH = True Or (SlidingSLH2 = True And Not LostImpactDHorSH) Or SlidingDr = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Impact DH-SH-SL", "0", QuestionNominalSize, ProductType, PriceBookID)
				ElseIf SlidingDHT = True Or SlidingSLHT = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Impact DHS", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf CaseInts = True Or SlidingDrT = True Or SlidingPICTr = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Impact Transom", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingPict = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Impact SP", "0", QuestionNominalSize, "", PriceBookID)
				End If
			ElseIf QuestionShapeRadius = True Then
				If CaseInts = True Or SlidingDrT = True Or SlidingPICTr = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Impact Radius", "0", QuestionNominalSize, "", PriceBookID)
				End If
			ElseIf QuestionShapeOct = True Then
				If SlidingDrT = True Or SlidingPICTr = True Or CaseInts = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Impact Octagon", "0", QuestionNominalSize, "", PriceBookID)
				End If
			End If

		ElseIf Impact = False Then

			' Unlike the impact chain, neither the performance answer nor the unit size changes
			' the table chosen in this chain.
			If QuestionShape Or oWindow.Shape = WindowTypes.uswRoundTopCircle Or oWindow.Shape = WindowTypes.uswRoundTopGothic Then
				If CaseInterior = True Or CasementAwning = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Non Impact CS-AW", "0", QuestionNominalSize, ProductType, PriceBookID)
				ElseIf CasementAwningTransom = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Non Impact CSP", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingDH = True Or SlidingSLH2 = True Or SlidingDr = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Non Impact DH-SH-SL", "0", QuestionNominalSize, ProductType, PriceBookID)
				ElseIf SlidingDHT = True Or SlidingSLHT = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Non Impact DHS-SHS", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf CaseInts = True Or SlidingDrT = True Or SlidingPICTr = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Non Impact Transom", "0", QuestionNominalSize, "", PriceBookID)
				ElseIf SlidingPict = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Non Impact SP", "0", QuestionNominalSize, "", PriceBookID)
				End If
			ElseIf QuestionShapeRadius = True Then
				If CaseInts = True Or SlidingDrT = True Or SlidingPICTr = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Non Impact Radius", "0", QuestionNominalSize, "", PriceBookID)
				End If
			ElseIf QuestionShapeOct = True Then
				If SlidingDrT = True Or SlidingPICTr = True Or CaseInts = True Then
					VinylCost = DataAccess.LookupPricingAttr("Beige Vinyl Add - Windquest Non Impact Octagon", "0", QuestionNominalSize, "", PriceBookID)
				End If
			End If
		End If
		' At most one lookup runs per call, so the result is that single table value, not a sum.
		BeigeVinylPrice = VinylCost

	End Function

	''' <summary>
	''' Returns the interior vinyl laminate price for a balance cover, drywall receptor or sash stop
	''' piece. A key chosen from the component part and the top wrapping's casing answer selects a
	''' per-length rate under "555". The selected piece then decides which length the rate is
	''' multiplied by, and pieces with no matching branch return 0.
	''' </summary>
	Private Function VinylInteriorLaminate(oCommon As VSACommon, oWindow As Window) As System.Single

		Dim dResult As WeltaRia.Data.PricingReturnCodes
		Dim VinylAdd As String
		Dim NominalSize As String
		Dim CaseIntState As Boolean
		Dim SlidingD As Boolean
		Dim SlidingTS As Boolean
		Dim JamblinerColor As String = ""
		Dim QueryString As String
		Dim Shape As String
		Dim BaseOverrideType As String
		Dim LookupResult As String
		Dim PriceBookID As Integer = 0
		Dim SelectedItemZero As String
		Dim ComponentPart As String
		Dim WindowType As String
		Dim QuestionSubUnit As String
		Dim QuestionOverrideType As String
		Dim TotalCost As Single = 0
		Dim VinylCost As Single
		Dim NewHeight As Single
		Dim NewWidth As Single
		Dim WindowHeight As Single
		Dim FSSubUnitResult As String
		Dim oWindowTreeNode As Window
		Dim itsTopNode As Window
		Dim rootNode As Window
		Dim TopWrapping As AVSAWrapping

		PriceBookID = GetPriceBookID(oWindow.LibraryObject)
		FSSubUnitResult = ""

		'check whether the item is a window or the first node (if it has children it progresses
		rootNode = oWindow
		' This loop follows ParentWindow links until it reaches a window with no parent. The
		' casing answer is then read from that root's wrapping, not from oWindow.
		While rootNode.ParentWindow Is Nothing = False
			rootNode = rootNode.ParentWindow
		End While

		'Find the node's top wrapping
		TopWrapping = rootNode.ParentWrapping

		SelectedItemZero = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True, "")
		ComponentPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True, "")
		WindowType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
		' CType throws InvalidCastException if the top wrapping cannot be converted to
		' VSAWrapping.
		QuestionSubUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(TopWrapping, VSAWrapping), "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")


		SlidingD = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
		SlidingTS = CSSharedFunctions.CC_IsTripleSlider(oWindow)

		'the unit is balance cover (on new prices not needed we just need to correct on old prices for DS and TS and then need to cut bc percentages)
		Dim oWindowWidthFl, oWindowHeightFl As Single
		Dim DHSash3Sides, DHSash4Sides As Single


		' All four custom values are computed before any branching, whichever piece is being
		' priced. The width and height values are divided by 12 below, while the two side totals
		' are multiplied by the rate as they are.
		oWindowWidthFl = CSSharedFunctions.CustomValue("GetSMGOverallROWidth", oCommon, oWindow)
		oWindowHeightFl = CSSharedFunctions.CustomValue("GetSMGOverallROHeight", oCommon, oWindow)
		DHSash3Sides = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt3Sides", oCommon, oWindow)
		DHSash4Sides = CSSharedFunctions.CustomValue("CalculateSMGOverallRoughOpeningPerFt4Sides", oCommon, oWindow)

		' Balance Cover takes precedence over the drywall answer, which takes precedence over Sash
		' Stop. If none of them applies, the key stays empty.
		If ComponentPart = "Balance Cover" Then
			FSSubUnitResult = "BC"
		ElseIf QuestionSubUnit = "Drywall Receptor - 3 sides" Or QuestionSubUnit = "Drywall Receptor - 4 sides" Then
			FSSubUnitResult = "DWR"
		ElseIf ComponentPart = "Sash Stop" Then
			FSSubUnitResult = "SS"
		End If
		' This one rate lookup serves every branch below.
		VinylCost = DataAccess.LookupPricingAttr(FSSubUnitResult, "555", "-", "-", PriceBookID)

		If ComponentPart = "Balance Cover" Then
			If SelectedItemZero = "Complete Set" Then
				' Example: an overall height of 96 at a rate of 1.5 gives 96 / 12 × 1.5 = 12 for a
				' complete set, and 96 / 2 / 12 × 1.5 = 6 for one side.
				TotalCost = SharedLibrary.MathHelpers.Round((oWindowHeightFl / 12 * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			ElseIf SelectedItemZero = "Left" Or SelectedItemZero = "Right" Then
				TotalCost = SharedLibrary.MathHelpers.Round((oWindowHeightFl / 2 / 12 * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			End If
		ElseIf QuestionSubUnit = "Drywall Receptor - 3 sides" Then
			' The 3-sided receptor has no Sill piece, so selecting Sill returns 0. The 4-sided
			' branch below prices Head and Sill alike, by width.
			If SelectedItemZero = "Complete Set" Then
				TotalCost = SharedLibrary.MathHelpers.Round((DHSash3Sides * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			ElseIf SelectedItemZero = "Head" Then
				TotalCost = SharedLibrary.MathHelpers.Round((oWindowWidthFl / 12 * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			ElseIf SelectedItemZero = "Left" Or SelectedItemZero = "Right" Then
				TotalCost = SharedLibrary.MathHelpers.Round((oWindowHeightFl / 12 * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			End If
		ElseIf QuestionSubUnit = "Drywall Receptor - 4 sides" Then
			If SelectedItemZero = "Complete Set" Then
				TotalCost = SharedLibrary.MathHelpers.Round((DHSash4Sides * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			ElseIf SelectedItemZero = "Head" Or SelectedItemZero = "Sill" Then
				TotalCost = SharedLibrary.MathHelpers.Round((oWindowWidthFl / 12 * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			ElseIf SelectedItemZero = "Left" Or SelectedItemZero = "Right" Then
				TotalCost = SharedLibrary.MathHelpers.Round((oWindowHeightFl / 12 * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			End If
		ElseIf SlidingD Then
			' Double sliders count two heights for a complete set: a height of 96 at a rate of 1.5
			' gives 96 × 2 / 12 × 1.5 = 24. Sash Stop pieces get a price only through this branch
			' or the triple-slider branch, because no branch tests Sash Stop directly.
			If SelectedItemZero = "Complete Set" Then
				TotalCost = SharedLibrary.MathHelpers.Round((oWindowHeightFl * 2 / 12 * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			ElseIf SelectedItemZero = "Left" Or SelectedItemZero = "Right" Then
				TotalCost = SharedLibrary.MathHelpers.Round((oWindowHeightFl / 12 * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			End If
		ElseIf SlidingTS Then
			If SelectedItemZero = "Complete Set" Then
				' Triple sliders price a complete set from the 4-sided rough-opening total, the
				' same figure used for the 4-sided drywall receptor.
				TotalCost = SharedLibrary.MathHelpers.Round((DHSash4Sides * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			ElseIf SelectedItemZero = "Head" Or SelectedItemZero = "Sill" Then
				TotalCost = SharedLibrary.MathHelpers.Round((oWindowWidthFl / 12 * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			ElseIf SelectedItemZero = "Left" Or SelectedItemZero = "Right" Then
				TotalCost = SharedLibrary.MathHelpers.Round((oWindowHeightFl / 12 * VinylCost), 0.05, GeneralMath.RoundDirection.Nearest)
			End If
		End If
		VinylInteriorLaminate = TotalCost
		Exit Function

	End Function

#End Region

End Class
