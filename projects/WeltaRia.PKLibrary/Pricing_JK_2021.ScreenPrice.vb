' Works out one screen-related price component for a window, chosen by the strReturn key. The
' function climbs to the root window and reads its product flags, configurator answers and
' computed screen measurements. It then runs a long series of product-specific blocks that fill
' nine price variables from price-book tables (DataAccess lookups) and shared formulas
' (CSSharedFunctions.CustomValue). Non-vinyl and vinyl products take separate branches, and both
' then share the mesh, applied-screen and radius surcharge steps. The blocks are separate If
' statements run in sequence, so when several match, the later block overwrites the earlier price
' and block order decides the result.
Imports System.Math
Imports WeltaRia.PKLibrary.DBPricing
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports TormeVex

Partial Public Class Pricing_JK_2021
	Inherits VSAPKLibrary

	''' <summary>
	''' Returns only the component named by strReturn, and every call recomputes everything, so a
	''' caller that needs several components repeats all flag reads and lookups once per key. The
	''' result is 0 in four cases: the root window has no included sub-unit screen, an inner
	''' multi-wide casement sash is prep-only or has no screen, no block assigns the requested
	''' component, or strReturn matches none of the nine keys. In each case the function ends
	''' without a Return, so it yields the default Single value.
	''' </summary>
	Private Function ScreenPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Single


		'+++++++++++++++++++++++++++++++++++++++++SCREEN PRICING+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
		Dim key As Data.PricingReturnCodes

		' These flags keep their default False unless the included-screen check below passes. They
		' are all read from the root window, so a sub-unit is classified by the unit it belongs
		' to, not by itself.
		Dim blnIs4500 As Boolean
		Dim blnIsAnodizedScreen As Boolean
		Dim blnIsAwning As Boolean
		Dim blnIsBasement As Boolean
		Dim blnIsCasement As Boolean
		Dim blnIsCompleteUnit As Boolean
		Dim blnIsCustomSizeUnit As Boolean
		Dim blnIsDHGroup As Boolean
		Dim blnIsDHSHVentProduct As Boolean
		Dim blnIsDoor As Boolean
		Dim blnIsDoubleHung As Boolean
		Dim blnIsDoubleSlider As Boolean
		Dim blnIsDoubleSliding As Boolean
		Dim blnIsExteriorDoor As Boolean
		Dim blnIsForgent As Boolean
		Dim blnIsForgentSlidingWindow As Boolean
		Dim blnIsForgentTripleSlidingWindow As Boolean
		Dim blnIsFourWide As Boolean
		Dim blnIsFrenchCasement As Boolean
		Dim blnIsFrenchCSpricedAsCS As Boolean
		Dim blnIsFSCSSlidingDoor As Boolean
		Dim blnIsGothic As Boolean
		Dim blnIsHalfRound As Boolean
		Dim blnIsInswgCSpricedAsCS As Boolean
		Dim blnIsInswingCasement As Boolean
		Dim blnIsInswingFrenchCasement As Boolean
		Dim blnIsLatitude As Boolean
		Dim blnIsLooseScreen As Boolean
		Dim blnIsOneWide As Boolean
		Dim blnIsOversized As Boolean
		Dim blnIsOversizedAwnPricedAsPicture As Boolean
		Dim blnIsPictureSlider As Boolean
		Dim blnIsPocketWindow As Boolean
		Dim blnIsQuadSliding As Boolean
		Dim blnIsRadiusHead As Boolean
		Dim blnIsRemodSize As Boolean
		Dim blnIsScreen As Boolean
		Dim blnIsSHGroup As Boolean
		Dim blnIsSingleHung As Boolean
		Dim blnIsSingleSlider As Boolean
		Dim blnIsSingleSliding As Boolean
		Dim blnIsSlidingDoor As Boolean
		Dim blnIsStdRemodDoorSize As Boolean
		Dim blnIsSULeft As Boolean
		Dim blnIsSULeftandRight As Boolean
		Dim blnIsSURight As Boolean
		Dim blnIsTiltSlideDoor As Boolean
		Dim blnIsTiltTurn As Boolean
		Dim blnIsTripleSlider As Boolean
		Dim blnIsTripleSliding As Boolean
		Dim blnIsTrueOversizedFrenchCasement As Boolean
		Dim blnIsTwoWide As Boolean
		Dim blnIsVentCSGroup As Boolean
		Dim blnIsVentingSidelite As Boolean
		Dim blnIsVinyl As Boolean
		Dim blnIsVistaLuxe As Boolean
		Dim blnIsWindquest As Boolean
		Dim blnIsWoodWrapScreen As Boolean
		Dim blnIsCSBase As Boolean
		Dim blnRunNewScreen As Boolean
		Dim blnIsSubUnitIncludedScreen As Boolean
		Dim intPriceBookID As Integer
		Dim oTopWindow As Window
		Dim dblSashWidth As Single
		Dim dblFrenchSashWidth As Single
		Dim dblQuadScreenFactor As Single
		Dim dblScreenWidth As Single
		Dim dblScreenHeight As Single
		Dim dblSqFtAreaScreen As Single
		Dim dblPerFtScreen As Single
		Dim dblPerimeterFt As Single
		Dim dblBoxAreaSqFt As Single
		Dim dblBoxAreaFlkrSqFt As Single
		Dim dblRoughOpeningUI As Single
		Dim dblRoughOpeningFt As Single
		Dim dblROWidth As Single
		' Panels wide comes from the windowset layout and stays 0 when there is no parent
		' windowset or no such question. In that case none of the 2-, 3- or 4-wide sliding door
		' tables match.
		Dim dblPanelsWide As Single
		Dim strSeriesName As String
		Dim strSeriesID As String
		' Every price component starts at zero, so a component that no block assigns for this
		' product is returned as 0.
		Dim dblScreenPrice As Single = 0.0!
		Dim dblAnodizedScreenPrice As Single = 0.0!
		Dim dblScreenPrepPrice As Single = 0.0!
		Dim dblNoScreenNoPrepPrice As Single = 0.0!
		Dim strHardwareAccessoriesScreen As String
		Dim strSashMaterial As String
		Dim strHinging As String
		Dim strDoorHardware As String
		Dim strModel As String
		Dim strOperation As String
		Dim strNominalSize As String
		Dim strMatchExt As String
		Dim strScreenColor As String
		Dim strExteriorColor As String
		Dim strExtFilmFrameColor As String
		Dim strProductType As Object
		Dim strYes As String
		Dim dblUltraScreenPrice As Single = 0.0!
		Dim dblWoodWrapPrice As Single = 0.0!
		Dim dblScreenMeshPrice As Single = 0.0!
		Dim dblScreenAppliedPrice As Single = 0.0!
		Dim dblRadiusPrice As Single = 0.0!
		Dim strUltraScreen As String
		Dim strScreenTrack As String
		Dim strRetractableScreen As String
		Dim strScreenApplied As String
		Dim strNo144Screen As String
		Dim strScreenMeshType As String
		Dim strProductCode As String
		Dim strModelCode As String
		Dim strMeshProductCode As String
		Dim strMeshModelCode As String

		' Follows ParentWindow links until a window has no parent. A window that is already the
		' root is used unchanged.
		oTopWindow = oWindow
		Do While oTopWindow.ParentWindow IsNot Nothing
			oTopWindow = oTopWindow.ParentWindow
		Loop

		' Every lookup below takes this price book ID, so the same table names resolve against the
		' book that belongs to the window's library object.
		intPriceBookID = GetPriceBookID(oWindow.LibraryObject)
		strYes = "Yes"
		strSeriesID = CStr(oWindow.SeriesID)

		' Gate for all pricing: when the root window has no included sub-unit screen, nothing
		' below runs and every key returns 0.
		blnIsSubUnitIncludedScreen = CSSharedFunctions.CC_IsSubUnitIncludedScreen(oTopWindow)

		If blnIsSubUnitIncludedScreen Then
			blnIsCasement = CSSharedFunctions.CC_IsCasementProduct(oTopWindow)
			blnIsVentCSGroup = CSSharedFunctions.CC_IsVentCSGroup(oTopWindow)
			blnIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oTopWindow)
			blnIsAwning = CSSharedFunctions.CC_IsAwning(oTopWindow)
			blnIsOversizedAwnPricedAsPicture = CSSharedFunctions.CC_IsOversizedAwnPricedAsPicture(oTopWindow)
			blnIsInswgCSpricedAsCS = CSSharedFunctions.CC_IsInswgCSpricedAsCS(oTopWindow)
			blnIsFrenchCSpricedAsCS = CSSharedFunctions.CC_IsFrenchCSpricedAsCS(oTopWindow)
			blnIsTrueOversizedFrenchCasement = CSSharedFunctions.CC_IsTrueOversizedFrenchCasement(oTopWindow)
			blnIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(oTopWindow)
			blnIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oTopWindow)
			blnIsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(oTopWindow)
			blnIsDHGroup = CSSharedFunctions.CC_IsDHGroup(oTopWindow)
			blnIsSHGroup = CSSharedFunctions.CC_IsSHGroup(oTopWindow)
			blnIsDHSHVentProduct = CSSharedFunctions.CC_IsDHSHVentProduct(oTopWindow)
			blnIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oTopWindow)
			blnIsSingleHung = CSSharedFunctions.CC_IsSingleHung(oTopWindow)
			blnIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oTopWindow)
			blnIsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(oTopWindow)
			blnIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oTopWindow)
			blnIsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(oTopWindow)
			blnIsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(oTopWindow)
			blnIsBasement = CSSharedFunctions.CC_IsBasement(oTopWindow)
			blnIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oTopWindow)
			blnIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oTopWindow)
			blnIsWoodWrapScreen = CSSharedFunctions.CC_IsWoodWrapScreen(oTopWindow)
			blnIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(oTopWindow)
			blnIsHalfRound = CSSharedFunctions.CC_IsHalfRound(oTopWindow)
			blnIsVinyl = CSSharedFunctions.CC_IsVinyl(oTopWindow)
			blnIsLatitude = CSSharedFunctions.CC_IsLatitude(oTopWindow)
			blnIsWindquest = CSSharedFunctions.CC_IsWindquest(oTopWindow)
			blnIsForgent = CSSharedFunctions.CC_IsForgent(oTopWindow)
			blnIsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(oTopWindow)
			blnIsFSCSSlidingDoor = CSSharedFunctions.CC_IsFSCSlidingDoor(oTopWindow)
			blnIsOversized = CSSharedFunctions.CC_IsOversized(oTopWindow)
			blnIsRemodSize = CSSharedFunctions.CC_IsRemodSize(oTopWindow)
			blnIsStdRemodDoorSize = CSSharedFunctions.CC_IsStdRemodDoorSize(oTopWindow)
			blnIsDoor = CSSharedFunctions.CC_IsDoor(oTopWindow)
			blnIsOneWide = CSSharedFunctions.CC_IsOneWide(oTopWindow)
			blnIsTwoWide = CSSharedFunctions.CC_IsTwoWide(oTopWindow)
			blnIsFourWide = CSSharedFunctions.CC_IsFourWide(oTopWindow)
			blnIsCustomSizeUnit = CSSharedFunctions.CC_IsCustomSizeUnit(oTopWindow)
			blnIsAnodizedScreen = CSSharedFunctions.CC_IsAnodizedScreen(oTopWindow)
			blnIsScreen = CSSharedFunctions.CC_IsScreen(oTopWindow)
			blnIs4500 = CSSharedFunctions.CC_Is4500(oTopWindow)
			blnIsTiltSlideDoor = CSSharedFunctions.CC_IsTiltSlideDoor(oTopWindow)
			blnIsGothic = CSSharedFunctions.CC_IsGothic(oTopWindow)
			blnIsVentingSidelite = CSSharedFunctions.CC_IsVentingSidelite(oTopWindow)
			blnIsForgentSlidingWindow = CSSharedFunctions.CC_IsForgentSlidingWindow(oTopWindow)
			blnIsForgentTripleSlidingWindow = CSSharedFunctions.CC_IsForgentTripleSlidingWindow(oTopWindow)
			blnIsSingleSliding = CSSharedFunctions.CC_IsSingleSliding(oTopWindow)
			blnIsDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(oTopWindow)
			blnIsTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oTopWindow)
			blnIsQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oTopWindow)
			blnIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oTopWindow)
			blnIsLooseScreen = CSSharedFunctions.CC_IsLooseScreen(oTopWindow)
			blnIsSULeft = CSSharedFunctions.CC_IsSULeft(oTopWindow)
			blnIsSURight = CSSharedFunctions.CC_IsSURight(oTopWindow)
			blnIsSULeftandRight = CSSharedFunctions.CC_IsSULeftandRight(oTopWindow)
			blnRunNewScreen = CSSharedFunctions.CC_RunNewScreen(oTopWindow)
			blnIsCSBase = CSSharedFunctions.CC_RunNewCSBase(oTopWindow)

			' Answers are read from the root window by group and question name, then compared as
			' exact option strings such as "Half Screen", "Push Out" or "Swinging Screen". Any
			' answer text that differs from these literals matches no branch that tests it.
			strHardwareAccessoriesScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Hardware-Accessories", "Screen", True)
			strRetractableScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True)
			strScreenTrack = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Hardware-Accessories", "Screen Track", True)
			strScreenApplied = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Hardware-Accessories", "Screen(s) Applied", True)
			strUltraScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Hardware-Accessories", "Ultra Screen", True)
			strNo144Screen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Hardware-Accessories", "#144 Screen", True)
			strScreenMeshType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Hardware-Accessories", "Mesh Type", True)
			strDoorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Hardware-Accessories", "Door Hardware", True)
			strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model", True)
			strOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Operation", True)
			strSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sash Material", True)
			strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Hinging", True)
			strMatchExt = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Match All Exterior Colors", True)
			strScreenColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Screen Color", True)
			strExteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Exterior Color", True)
			strNominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Nominal Size", False)
			strProductType = oTopWindow.ProductType.ToString()
			strExtFilmFrameColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Species-Finish-Color", "Exterior Film Frame Color", True)

			' Measurements come from named custom calculations on oWindow itself (not the root
			' window), passing oCommon. The ReturnScreenPriceByFormula calls further down pass
			' Nothing in its place.
			dblScreenWidth = CSSharedFunctions.CustomValue("ReturnScreenOSMW", oCommon, oWindow)
			dblScreenHeight = CSSharedFunctions.CustomValue("ReturnScreenOSMH", oCommon, oWindow)
			dblSqFtAreaScreen = CSSharedFunctions.CustomValue("CalculateScreenOSMSqFt", oCommon, oWindow)
			dblPerFtScreen = CSSharedFunctions.CustomValue("CalculateScreenOSMPerFt", oCommon, oWindow)
			dblPerimeterFt = CSSharedFunctions.CustomValue("CalculateScreenOSMPerimeterFt", oCommon, oWindow)
			dblBoxAreaSqFt = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)
			dblBoxAreaFlkrSqFt = CSSharedFunctions.CustomValue("CalculateBoxSizeFlkrSqFt", oCommon, oWindow)
			dblRoughOpeningUI = CSSharedFunctions.CustomValue("CalculateRoughOpeningUI", oCommon, oWindow)
			dblRoughOpeningFt = CSSharedFunctions.CustomValue("CalculateRoughOpeningSQFT", oCommon, oWindow)
			dblROWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, oWindow)
			strSeriesName = oWindow.SeriesName.ToString()

			dblPanelsWide = 0
			' AndAlso stops evaluation when there is no parent windowset, so LayoutQuestions is
			' never indexed on a missing object.
			If oTopWindow.ParentWindowset IsNot Nothing AndAlso oTopWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
				dblPanelsWide = oTopWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
			End If

			' Non-vinyl products. Each block below tests its own flags independently, so a unit
			' that matches several blocks gets the price from the last one.
			If Not blnIsVinyl Then
				' VB's And binds tighter than Or, so this runs for vent casement units that are
				' either not French, or French with model Push Out and a Swinging Screen. The
				' French casement block further down covers the opposite French case.
				If blnIsVentCSGroup And (Not blnIsFrenchCasement Or blnIsFrenchCasement And strModel = "Push Out" And strHardwareAccessoriesScreen = "Swinging Screen") Then
					' Arch and eyebrow shapes skip the formula here and can only get the oversized
					' area price in the ElseIf.
					If Not (oWindow.Shape = WindowTypes.Arch Or oWindow.Shape = WindowTypes.Eyebrow) Then
						' With multi-wide casement pricing, an inner venting sash (neither first
						' nor last) with Prep Only or No Screen - No Prep exits at once. Every
						' requested component is then 0 for that sash.
						If CSSharedFunctions.CC_MultiWideCasementPricing(oWindow) And Not (CSSharedFunctions.CC_IsFirstVentingOfMultiWideCS(oWindow) Or CSSharedFunctions.CC_IsLastVentingOfMultiWideCS(oWindow)) Then
							If strHardwareAccessoriesScreen = "Prep Only" Or strHardwareAccessoriesScreen = "No Screen - No Prep" Then
								Exit Function
							End If
						End If
						dblSashWidth = 0
						If Not blnIsFrenchCasement Then
							dblSashWidth = oTopWindow.Width
						Else
							dblSashWidth = oTopWindow.Width / 2
						End If
						' Formula price for the sash being priced; oWindow, not the root window,
						' is passed.
						dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
					ElseIf blnIsScreen And (blnIsOversized Or oWindow.Shape = WindowTypes.Arch Or oWindow.Shape = WindowTypes.Eyebrow) Then
						dblScreenPrice = dblBoxAreaSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Non-Vinyl Window 2017", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
					End If
					' The anodized component is twice whatever screen price stands at this point,
					' so 45 gives 90. It is skipped when the new-screen routine flag is set. The
					' same rule recurs in most non-vinyl blocks below.
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						dblAnodizedScreenPrice = dblScreenPrice * 2
					End If
					' The No Screen - No Prep value is a table amount keyed by the answer text,
					' kept in its own component rather than subtracted from dblScreenPrice. Push
					' Out models never receive it here.
					If strHardwareAccessoriesScreen = "No Screen - No Prep" And Not (strModel = "Push Out") Then
						dblNoScreenNoPrepPrice = DataAccess.LookupPricingAttr("Screen - CS-AW No Screen No Prep Add 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
					End If
				End If

				' An awning replaces any price the casement block set, then repeats the anodized
				' and no-screen rules.
				If blnIsAwning Then
					dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						dblAnodizedScreenPrice = dblScreenPrice * 2
					End If
					If strHardwareAccessoriesScreen = "No Screen - No Prep" And Not (strModel = "Push Out") Then
						dblNoScreenNoPrepPrice = DataAccess.LookupPricingAttr("Screen - CS-AW No Screen No Prep Add 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
					End If
				End If

				' French casements other than push-out with a swinging screen always take the
				' formula price, whether or not they belong to the vent casement group.
				If blnIsFrenchCasement And Not (strModel = "Push Out" And strHardwareAccessoriesScreen = "Swinging Screen") Then
					dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						dblAnodizedScreenPrice = dblScreenPrice * 2
					End If
					If strHardwareAccessoriesScreen = "No Screen - No Prep" And Not (strModel = "Push Out") Then
						dblNoScreenNoPrepPrice = DataAccess.LookupPricingAttr("Screen - CS-AW No Screen No Prep Add 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
					End If
				End If

				' Inswing casement at standard size uses a width-by-height table keyed by the root
				' window's size. An oversized unit flagged as priced like a standard casement
				' matches neither branch and keeps whatever earlier block set. Here the No Screen
				' - No Prep amount applies regardless of model.
				If blnIsInswingCasement Then
					If Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingDim("ScreenPricesInswingCasement 2017", "0", oTopWindow.Width, oTopWindow.Height, key, intPriceBookID)
					ElseIf blnIsOversized And blnIsScreen And Not blnIsInswgCSpricedAsCS Then
						dblScreenPrice = dblBoxAreaSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Non-Vinyl Window 2017", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
					End If
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						dblAnodizedScreenPrice = dblScreenPrice * 2
					End If
					If strHardwareAccessoriesScreen = "No Screen - No Prep" Then
						dblNoScreenNoPrepPrice = DataAccess.LookupPricingAttr("Screen - CS-AW No Screen No Prep Add 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
					End If
				End If

				If blnIsInswingFrenchCasement Then
					dblFrenchSashWidth = 0
					dblFrenchSashWidth = oTopWindow.Width / 2
					' Standard size not priced as a casement uses the French width-by-height
					' table. Standard size priced as a casement and not loose uses the formula
					' price doubled, e.g. 55 becomes 110.
					If Not blnIsOversized And Not blnIsInswgCSpricedAsCS Then
						dblScreenPrice = DataAccess.LookupPricingDim("ScreenPricesInswingFrenchCasement 2017", "0", oTopWindow.Width, oTopWindow.Height, key, intPriceBookID)
					ElseIf Not blnIsOversized And blnIsInswgCSpricedAsCS And Not blnIsLooseScreen Then
						dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
						dblScreenPrice *= 2
					ElseIf blnIsOversized And blnIsScreen And Not blnIsInswgCSpricedAsCS And blnIsTrueOversizedFrenchCasement Or blnIsLooseScreen And blnIsInswgCSpricedAsCS Then
						If Not blnIsLooseScreen Then
							dblScreenPrice = dblBoxAreaSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Non-Vinyl Window 2017", "0", strYes, "", intPriceBookID)
							dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
						ElseIf blnIsLooseScreen Then
							' A loose screen uses the screen's own area instead of the box area
							' and rounds upward on a step of 1 instead of 0.05.
							dblScreenPrice = dblSqFtAreaScreen * DataAccess.LookupPricingAttr("Screen - Oversized Non-Vinyl Window 2017", "0", strYes, "", intPriceBookID)
							dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
						End If
					End If
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						dblAnodizedScreenPrice = dblScreenPrice * 2
					End If
					If strHardwareAccessoriesScreen = "No Screen - No Prep" Then
						dblNoScreenNoPrepPrice = DataAccess.LookupPricingAttr("Screen - CS-AW No Screen No Prep Add 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
					End If
				End If

				' And binds tighter than Or, so any model containing "Push Out" enters regardless
				' of screen choice or the new-screen flag. A model containing "Crank Out" enters
				' only with a Retractable Screen and the flag off.
				If strModel.Contains("Push Out") Or strModel.Contains("Crank Out") And strHardwareAccessoriesScreen = "Retractable Screen" And Not blnRunNewScreen Then
					If blnIsRadiusHead Then
						' The radius add goes in before the multiplier so it is scaled as well: a
						' base of 40 plus an add of 10 at a multiplier of 1.5 gives 75.
						dblScreenPrice += DataAccess.LookupPricingAttr("Screen - CS-AW Wood Wrap Radius Screen Add 2017", "0", strYes, "", intPriceBookID)
					End If
					' The multiplier row is keyed by the current screen answer, so a push-out unit
					' with another screen choice uses that choice's row.
					dblScreenPrice *= DataAccess.LookupPricingAttr("Screen - Push Out Screen Multiplier 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
					If strRetractableScreen = "Yes" Then
						' The recessed-head and white-channel amounts are added after the
						' multiplier, so they are never scaled by it.
						dblScreenPrice += DataAccess.LookupPricingAttr(strYes, "58", "-", "-", intPriceBookID)
					End If
					If strScreenColor = "White Channel with White Weatherstrip" Then
						dblScreenPrice += DataAccess.LookupPricingAttr(strScreenColor, "58", "-", "-", intPriceBookID)
					End If
				End If

				' Wood-wrap price is keyed by the screen answer. It is skipped for Vista Luxe
				' complete units unless the new casement base applies, and whenever the new-screen
				' routine is on.
				If blnIsWoodWrapScreen And Not (blnIsVistaLuxe And blnIsCompleteUnit And Not blnIsCSBase) And Not blnRunNewScreen Then
					dblWoodWrapPrice = DataAccess.LookupPricingAttr("", "1784", strHardwareAccessoriesScreen, "", intPriceBookID)
					If blnIsRadiusHead Then
						dblWoodWrapPrice += DataAccess.LookupPricingAttr("Screen - CS-AW Wood Wrap Radius Screen Add 2017", "0", strYes, "", intPriceBookID)
					End If
				End If

				' Double- and single-hung are matched by product type text. Magnum, Old World
				' Classic and Majesta go to their own block below. Pocket windows are included
				' only when loose, and Full Screen Prep Only is excluded.
				If (strProductType = "DoubleHung" Or strProductType = "SingleHung") And Not (strModel = "Magnum") And Not (strModel = "Old World Classic") And Not (strModel = "Majesta") And (Not blnIsPocketWindow Or blnIsPocketWindow And blnIsLooseScreen) And Not (strHardwareAccessoriesScreen = "Full Screen Prep Only") Then
					' A plain unit uses the formula and a half round uses the half-circle table.
					' Half Screen Prep Only, or an oversized unit without a screen, keeps the
					' earlier value.
					If Not blnIsHalfRound And Not (strHardwareAccessoriesScreen = "Half Screen Prep Only") And Not blnIsOversized Then
						dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
					ElseIf blnIsHalfRound And Not (strHardwareAccessoriesScreen = "Half Screen Prep Only") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingDim("ScreenPricesDHHalfCircle 2017", "0", oTopWindow.Width, oTopWindow.Height, key, intPriceBookID)
					ElseIf blnIsOversized And blnIsScreen Then
						dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
					End If
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						dblAnodizedScreenPrice = dblScreenPrice * 2
					End If
					' The half-screen add is a table value keyed by model and goes into the prep
					' component. Single-hung and loose screens never get it.
					If (strHardwareAccessoriesScreen = "Half Screen" Or strHardwareAccessoriesScreen = "Half Screen Prep Only") And strProductType <> "SingleHung" And Not blnIsLooseScreen Then
						dblScreenPrepPrice = DataAccess.LookupPricingAttr("Screen - DH Half Screen Add 2017", "0", strModel, "", intPriceBookID)
					End If
					' A retractable screen scales the price by the multiplier row for "Retractable
					' Screen" and rounds upward on 0.05. Only then is the white-channel amount
					' added.
					If strHardwareAccessoriesScreen = "Retractable Screen" Then
						dblScreenPrice *= DataAccess.LookupPricingAttr("Screen - Push Out Screen Multiplier 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
						If strScreenColor = "White Channel with White Weatherstrip" Then
							dblScreenPrice += DataAccess.LookupPricingAttr(strScreenColor, "58", "-", "-", intPriceBookID)
						End If
					End If
				End If

				' These three models skip the hung block above because of its model exclusions, so
				' this block is their only hung-window pricing.
				If strModel = "Magnum" Or strModel = "Old World Classic" Or strModel = "Majesta" Then
					If Not (strHardwareAccessoriesScreen = "Half Screen Prep Only") And (Not blnIsOversized And Not (strModel = "Majesta" And strHardwareAccessoriesScreen = "Full Screen")) Then
						dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
					ElseIf (strModel = "Magnum" Or strModel = "Old World Classic") And blnIsOversized Or strModel = "Majesta" And (strHardwareAccessoriesScreen = "Full Screen" Or strHardwareAccessoriesScreen = "Half Screen" And blnIsOversized) Then
						dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
					End If
					' Any standard-size Half Screen ends with the formula price, whichever branch
					' above ran.
					If strHardwareAccessoriesScreen = "Half Screen" And Not blnIsOversized Then
						dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
					End If
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						dblAnodizedScreenPrice = dblScreenPrice * 2
					End If
					If (strHardwareAccessoriesScreen = "Half Screen" Or strHardwareAccessoriesScreen = "Half Screen Prep Only") And strProductType <> "SingleHung" And Not blnIsLooseScreen Then
						dblScreenPrepPrice = DataAccess.LookupPricingAttr("Screen - DH Half Screen Add 2017", "0", strModel, "", intPriceBookID)
					End If
				End If

				' A pocket window that is not loose skips the hung block above, so its screen
				' price is set only here.
				If blnIsPocketWindow Then
					If Not blnIsLooseScreen Then
						If strHardwareAccessoriesScreen = "No Screen - No Prep" Or strHardwareAccessoriesScreen = "Full Screen Prep Only" Then
							' No Screen - No Prep and Full Screen Prep Only replace the screen
							' price with the pocket deduct table value.
							dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Pocket DH No Screen Deduct 2017", "0", strYes, "", intPriceBookID)
						End If
						' For a non-loose pocket window the anodized component is the formula
						' price itself, not twice the screen price. For a half round it is the
						' half-circle table value times two. AndAlso skips the oversized test when
						' the earlier parts are false.
						If blnIsAnodizedScreen And Not blnRunNewScreen AndAlso Not blnIsOversized Then
							If Not blnIsHalfRound Then
								dblAnodizedScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
							ElseIf blnIsHalfRound Then
								dblAnodizedScreenPrice = DataAccess.LookupPricingDim("ScreenPricesDHHalfCircle 2017", "0", oTopWindow.Width, oTopWindow.Height, key, intPriceBookID) * 2
							End If
						End If
					End If
					' A loose pocket window follows the hung branches, except that an oversized
					' unit with a screen uses the box-area rate instead of the formula.
					If blnIsLooseScreen Then
						If Not blnIsHalfRound And Not (strHardwareAccessoriesScreen = "Half Screen Prep Only") And Not blnIsOversized Then
							dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
						ElseIf blnIsHalfRound And Not (strHardwareAccessoriesScreen = "Half Screen Prep Only") And Not blnIsOversized Then
							dblScreenPrice = DataAccess.LookupPricingDim("ScreenPricesDHHalfCircle 2017", "0", oTopWindow.Width, oTopWindow.Height, key, intPriceBookID)
						ElseIf blnIsOversized And blnIsScreen Then
							dblScreenPrice = dblBoxAreaSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Non-Vinyl Window 2017", "0", strYes, "", intPriceBookID)
							dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
						End If
						If blnIsAnodizedScreen And Not blnRunNewScreen Then
							dblAnodizedScreenPrice = dblScreenPrice * 2
						End If
					End If
				End If

				' Double sliders by product type text, and single or double sliding units by flag.
				' Remodel and standard sizes both take the formula price.
				If strProductType = "DoubleSlider" Or blnIsSingleSliding Or blnIsDoubleSliding Then
					If strProductType = "DoubleSlider" Then
						If Not blnIsRemodSize And Not (strHardwareAccessoriesScreen = "Half Screen Prep Only") And Not blnIsOversized Then
							dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
						ElseIf blnIsRemodSize And Not (strHardwareAccessoriesScreen = "Half Screen Prep Only") And Not blnIsOversized Then
							dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
						ElseIf blnIsOversized And blnIsScreen Then
							dblScreenPrice = dblBoxAreaSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Non-Vinyl Window 2017", "0", strYes, "", intPriceBookID)
							dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
						End If
					End If
					' Single and double sliding units always end with the box-area rate,
					' overriding anything the DoubleSlider branch set.
					If blnIsSingleSliding Or blnIsDoubleSliding Then
						dblScreenPrice = dblBoxAreaSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Non-Vinyl Window 2017", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
					End If
					' Half Screen is the last assignment in this block, so for these products a
					' half screen always carries the formula price.
					If strHardwareAccessoriesScreen = "Half Screen" Then
						dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
					End If
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						dblAnodizedScreenPrice = dblScreenPrice * 2
					End If
					If (strHardwareAccessoriesScreen = "Half Screen" Or strHardwareAccessoriesScreen = "Half Screen Prep Only") And strProductType <> "SingleHung" And Not blnIsLooseScreen Then
						dblScreenPrepPrice = DataAccess.LookupPricingAttr("Screen - DH Half Screen Add 2017", "0", strModel, "", intPriceBookID)
					End If
					If strHardwareAccessoriesScreen = "Retractable Screen" Then
						dblScreenPrice *= DataAccess.LookupPricingAttr("Screen - Push Out Screen Multiplier 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
						If strScreenColor = "White Channel with White Weatherstrip" Then
							dblScreenPrice += DataAccess.LookupPricingAttr(strScreenColor, "58", "-", "-", intPriceBookID)
						End If
					End If
				End If

				' Triple sliders by product type text, or triple sliding units by flag.
				If strProductType = "TripleSlider" Or blnIsTripleSliding Then
					If strProductType = "TripleSlider" Then
						If Not blnIsRemodSize And Not blnIsOversized Then
							dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
						ElseIf blnIsRemodSize Then
							dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
						ElseIf blnIsOversized And blnIsScreen Then
							' The oversized triple slider uses the box area named Flkr. The
							' rounded amount is doubled, so 37.5 becomes 75.
							dblScreenPrice = dblBoxAreaFlkrSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Non-Vinyl Window 2017", "0", strYes, "", intPriceBookID)
							dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
							dblScreenPrice *= 2
						End If
					End If
					If blnIsTripleSliding Then
						' Triple sliding units are priced by perimeter: perimeter feet times the
						' per-foot rate plus a base amount, then rounded. For example, 20 ft at 2
						' plus a base of 15 gives 55.
						dblScreenPrice = dblPerimeterFt * DataAccess.LookupPricingAttr("Screen - Oversized Magnum DH Perim.Ft. 2017", "0", strYes, "", intPriceBookID)
						dblScreenPrice += DataAccess.LookupPricingAttr("Screen - Oversized Magnum DH Base 2017", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
					End If
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						dblAnodizedScreenPrice = dblScreenPrice * 2
					End If
					' A loose screen for only the left or the right unit halves both the screen
					' and the anodized price, which was already set from the full amount.
					If blnIsLooseScreen And (blnIsSULeft Or blnIsSURight) Then
						dblScreenPrice /= 2
						dblAnodizedScreenPrice /= 2
					End If
					' A half screen halves the triple slider price but doubles the triple sliding
					' price: 120 becomes 60 or 240.
					If strHardwareAccessoriesScreen = "Half Screen" And Not blnIsTripleSliding Then
						dblScreenPrice = dblScreenPrice * 0.5
					ElseIf strHardwareAccessoriesScreen = "Half Screen" And blnIsTripleSliding Then
						dblScreenPrice *= 2
					End If
					If strHardwareAccessoriesScreen = "Retractable Screen" Then
						dblScreenPrice *= DataAccess.LookupPricingAttr("Screen - Push Out Screen Multiplier 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
						If strScreenColor = "White Channel with White Weatherstrip" Then
							dblScreenPrice += DataAccess.LookupPricingAttr(strScreenColor, "58", "-", "-", intPriceBookID)
						End If
					End If
				End If

				' The factor is 2 only for ASSA hinging with a Half Screen, otherwise 1.
				If blnIsQuadSliding Then
					dblQuadScreenFactor = 1
					If strHinging = "ASSA" And strHardwareAccessoriesScreen = "Half Screen" Then
						dblQuadScreenFactor = 2
					End If
					dblScreenPrice = dblPerimeterFt * DataAccess.LookupPricingAttr("Screen - Oversized Magnum DH Perim.Ft. 2017", "0", strYes, "", intPriceBookID)
					dblScreenPrice += DataAccess.LookupPricingAttr("Screen - Oversized Magnum DH Base 2017", "0", strYes, "", intPriceBookID)
					' The rounded perimeter price is multiplied by the factor. The anodized
					' component multiplies that result by the factor again, so a rounded 50 with
					' factor 2 gives a screen price of 100 and an anodized price of 200.
					dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up) * dblQuadScreenFactor
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						dblAnodizedScreenPrice = dblScreenPrice * dblQuadScreenFactor
					End If
					' Halving for a loose left or right unit applies only when the factor is 2,
					' undoing that doubling for a single side.
					If blnIsLooseScreen And (blnIsSULeft Or blnIsSURight) And dblQuadScreenFactor = 2 Then
						dblScreenPrice /= 2
						dblAnodizedScreenPrice /= 2
					End If
					If strHardwareAccessoriesScreen = "Retractable Screen" Then
						dblScreenPrice *= DataAccess.LookupPricingAttr("Screen - Push Out Screen Multiplier 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
						If strScreenColor = "White Channel with White Weatherstrip" Then
							dblScreenPrice += DataAccess.LookupPricingAttr(strScreenColor, "58", "-", "-", intPriceBookID)
						End If
					End If
				End If

				' Tilt-turn is priced on rough opening square feet and rounded upward on a 0.1
				' step. The retractable multiplier that follows is not rounded again.
				If blnIsTiltTurn Then
					dblScreenPrice = dblRoughOpeningFt * DataAccess.LookupPricingAttr("Screen - Tilt-Turn per Sq. Ft. 2017", "0", strYes, "", intPriceBookID)
					dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.1, GeneralMath.RoundDirection.Up)
					If strHardwareAccessoriesScreen = "Retractable Screen" Then
						dblScreenPrice *= DataAccess.LookupPricingAttr("Screen - Push Out Screen Multiplier 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
						If strScreenColor = "White Channel with White Weatherstrip" Then
							dblScreenPrice += DataAccess.LookupPricingAttr(strScreenColor, "58", "-", "-", intPriceBookID)
						End If
					End If
				End If

				' Exterior doors, except venting sidelites, which have their own block below.
				If blnIsExteriorDoor And Not blnIsVentingSidelite Then
					' Standard-size sliding screens are priced by nominal size, with a separate
					' table for fiberglass sash.
					If (strHardwareAccessoriesScreen = "Sliding Screen" Or strHardwareAccessoriesScreen = "Double Sliding Screen") And Not blnIsOversized Then
						If strSashMaterial <> "Fiberglass" Then
							dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Ext Door Sliding Screen 2017", "0", strNominalSize, "", intPriceBookID)
						Else
							dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Ext FG Door Sliding Screen 2017", "0", strNominalSize, "", intPriceBookID)
						End If
					ElseIf strHardwareAccessoriesScreen = "Sliding Screen" And blnIsOversized Then
						dblScreenPrice = dblSqFtAreaScreen * DataAccess.LookupPricingAttr("Screen - Oversized Garden Aire Sq. Ft. 2017", "0", strYes, "", intPriceBookID)
						dblScreenPrice += DataAccess.LookupPricingAttr("Screen - Oversized Garden Aire Base 2017", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
					If strHardwareAccessoriesScreen = "Double Sliding Screen" Then
						dblScreenPrice *= 2
					End If
					' The sliding-screen prep applies to non-fiberglass, non-loose doors that have
					' any sliding screen choice or Screen Track set to Yes. It is doubled for
					' double sliding screens.
					If Not (strSashMaterial = "Fiberglass") And Not blnIsLooseScreen And (strHardwareAccessoriesScreen = "Sliding Screen" Or strHardwareAccessoriesScreen = "Sliding Screen Prep" Or strHardwareAccessoriesScreen.Contains("Double Sliding Screen") Or strScreenTrack = "Yes") Then
						dblScreenPrepPrice = DataAccess.LookupPricingAttr("Screen - Ext Swing Door Sliding Screen Prep 2017", "0", strYes, "", intPriceBookID)
						If strHardwareAccessoriesScreen.Contains("Double Sliding Screen") Then
							dblScreenPrepPrice *= 2
						End If
					End If
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						' An anodized door screen uses table A, keyed by screen color, when
						' exterior colors are not matched or the screen is loose. It uses table B,
						' keyed by exterior color, when Match All Exterior Colors is Yes.
						If strMatchExt = "No" Or blnIsLooseScreen Then
							dblAnodizedScreenPrice = DataAccess.LookupPricingAttr("Screen - Door Sliding Screen Anodized Add (A) 2017", "0", strScreenColor, "", intPriceBookID)
						ElseIf strMatchExt = "Yes" Then
							dblAnodizedScreenPrice = DataAccess.LookupPricingAttr("Screen - Door Sliding Screen Anodized Add (B) 2017", "0", strExteriorColor, "", intPriceBookID)
						End If
						If strHardwareAccessoriesScreen = "Double Sliding Screen" Then
							dblAnodizedScreenPrice *= 2
						End If
					End If
					' One- and two-wide swinging screens both take the formula price. Other widths
					' keep the earlier value.
					If strHardwareAccessoriesScreen = "Swinging Screen" Then
						If blnIsOneWide Then
							dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
						ElseIf blnIsTwoWide Then
							dblScreenPrice = CSSharedFunctions.CustomValue("ReturnScreenPriceByFormula", Nothing, oWindow)
						End If
						If blnIsCustomSizeUnit Then
							' A custom size unit gets 1.5 times the price, so 200 becomes 300.
							dblScreenPrice = dblScreenPrice * 1.5
						End If
						If blnIsAnodizedScreen And Not blnRunNewScreen Then
							' The anodized component is only the increase: price times multiplier
							' minus price. A price of 300 at a multiplier of 1.25 gives 75.
							dblAnodizedScreenPrice = dblScreenPrice * DataAccess.LookupPricingAttr("Screen - Door Swinging Screen Anodized Mult. 2017", "0", strYes, "", intPriceBookID) - dblScreenPrice
						End If
					End If
				End If

				' Sliding doors at standard size pick a width-by-height table by panel count.
				' Other counts at standard size set nothing here.
				If blnIsSlidingDoor Then
					If dblPanelsWide = 2 And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingDim("ScreenPricesGardenAire2wd 2017", "0", oTopWindow.Width, oTopWindow.Height, key, intPriceBookID)
					ElseIf dblPanelsWide = 3 And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingDim("ScreenPricesGardenAire3wd 2017", "0", oTopWindow.Width, oTopWindow.Height, key, intPriceBookID)
					ElseIf dblPanelsWide = 4 And Not blnIsOversized Then
						' And binds tighter than Or: this means a complete unit, or a loose screen
						' for both left and right. A loose screen for one side gets half the
						' 4-wide table value.
						If blnIsCompleteUnit Or blnIsSULeftandRight And blnIsLooseScreen Then
							dblScreenPrice = DataAccess.LookupPricingDim("ScreenPricesGardenAire4wd 2017", "0", CStr(oTopWindow.Width), CStr(oTopWindow.Height), key, intPriceBookID)
						ElseIf blnIsLooseScreen And (blnIsSULeft Or blnIsSURight) Then
							dblScreenPrice = DataAccess.LookupPricingDim("ScreenPricesGardenAire4wd 2017", "0", CStr(oTopWindow.Width), CStr(oTopWindow.Height), key, intPriceBookID) / 2
						End If
					ElseIf blnIsOversized Then
						dblScreenPrice = dblSqFtAreaScreen * DataAccess.LookupPricingAttr("Screen - Oversized Garden Aire Sq. Ft. 2017", "0", strYes, "", intPriceBookID)
						dblScreenPrice += DataAccess.LookupPricingAttr("Screen - Oversized Garden Aire Base 2017", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
					' Ultra screen at standard size comes from a table keyed by nominal size and
					' panel count. When oversized, it is the increase from the oversized
					' multiplier applied to the screen price, rounded upward on 0.1.
					If strUltraScreen = "Yes" And Not blnIsOversized And Not blnRunNewScreen Then
						dblUltraScreenPrice = DataAccess.LookupPricingAttr(strNominalSize, "500", CStr(dblPanelsWide), "-", intPriceBookID)
					ElseIf strUltraScreen = "Yes" And blnIsOversized And Not blnRunNewScreen Then
						dblUltraScreenPrice = dblScreenPrice * DataAccess.LookupPricingAttr("Screen - Oversized Garden Aire Mult. 2017", "0", strYes, "", intPriceBookID) - dblScreenPrice
						dblUltraScreenPrice = MathHelpers.Round(dblUltraScreenPrice, 0.1, GeneralMath.RoundDirection.Up)
					End If
					' A #144 screen writes into the same ultra component and replaces any ultra
					' price set just above.
					If strNo144Screen = "Yes" And Not blnRunNewScreen Then
						dblUltraScreenPrice = DataAccess.LookupPricingAttr(strYes, "277", "-", "-", intPriceBookID)
					End If
					' And binds tighter than Or: the prices double for oversized four-wide doors
					' beyond either size limit in the condition (complete unit, or loose left and
					' right), or for AFA hinging with a complete unit or loose left and right.
					' Ultra doubles with the screen price.
					If blnIsOversized And blnIsFourWide And (oTopWindow.Width > 238.59375 Or oTopWindow.Height > 122.4375) And (blnIsCompleteUnit Or blnIsLooseScreen And blnIsSULeftandRight) Or strHinging = "AFA" And (blnIsCompleteUnit Or blnIsSULeftandRight And blnIsLooseScreen) Then
						dblScreenPrice *= 2
						dblUltraScreenPrice *= 2
					End If
					' Only the ultra component is halved for a single-side loose four-wide screen,
					' because the screen price was already halved by its table branch.
					If blnIsFourWide And blnIsLooseScreen And (blnIsSULeft Or blnIsSURight) Then
						dblUltraScreenPrice /= 2
					End If
					If blnIsAnodizedScreen And Not blnRunNewScreen Then
						If strMatchExt = "No" Or blnIsLooseScreen Then
							dblAnodizedScreenPrice = DataAccess.LookupPricingAttr("Screen - Door Sliding Screen Anodized Add (A) 2017", "0", strScreenColor, "", intPriceBookID)
						ElseIf strMatchExt = "Yes" Then
							dblAnodizedScreenPrice = DataAccess.LookupPricingAttr("Screen - Door Sliding Screen Anodized Add (B) 2017", "0", strExteriorColor, "", intPriceBookID)
						End If
						' The anodized add doubles for AFA hinging, any four-wide door, or a loose
						' left-and-right screen.
						If strHinging = "AFA" Or blnIsFourWide Or blnIsSULeftandRight And blnIsLooseScreen Then
							dblAnodizedScreenPrice *= 2
						End If
					End If
				End If

				' A venting sidelite with "Screen" is looked up by its operation. A Swinging
				' Screen is the box-area rate scaled by the multiplier row for "Swinging Screen",
				' then rounded upward on 0.05.
				If blnIsVentingSidelite Then
					If strHardwareAccessoriesScreen = "Screen" Then
						dblScreenPrice = DataAccess.LookupPricingAttr(strOperation, "643", "-", "Screen Only", intPriceBookID)
					ElseIf strHardwareAccessoriesScreen = "Swinging Screen" Then
						dblScreenPrice = dblBoxAreaSqFt * DataAccess.LookupPricingAttr("Screen - Oversized Non-Vinyl Window 2017", "0", strYes, "", intPriceBookID)
						dblScreenPrice *= DataAccess.LookupPricingAttr("Screen - Push Out Screen Multiplier 2017", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 0.05, GeneralMath.RoundDirection.Up)
					End If
				End If

			ElseIf blnIsVinyl Then
				' Vinyl awnings follow the pattern shared by the vinyl blocks below: standard-size
				' non-replacement units are looked up by nominal size. Replacement or oversized
				' units are the rough-opening measure times a per-unit rate, rounded upward on a
				' step of 1.
				If blnIsAwning Then
					If blnIsLatitude And Not (strModel = "Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude AW Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsWindquest And Not (strModel = "Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Windquest AW Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsLatitude And (strModel = "Replacement" Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Replcmnt CS-AW Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					ElseIf blnIsWindquest And (strModel = "Replacement" Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Windquest Replcmt CS-AW Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
				End If

				' Vinyl vent casements follow the same pattern. A radius head then scales
				' whichever price was set by the vinyl casement radius multiplier.
				If blnIsVentCSGroup Then
					If blnIsLatitude And Not (strModel = "Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude CS Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsWindquest And Not (strModel = "Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Windquest CS Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsLatitude And (strModel = "Replacement" Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Replcmnt CS-AW Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					ElseIf blnIsWindquest And (strModel = "Replacement" Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Windquest Replcmt CS-AW Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
					If blnIsRadiusHead Then
						dblScreenPrice *= DataAccess.LookupPricingAttr("Radius Multiplier - Vinyl CS", "0", strYes, "", intPriceBookID)
					End If
				End If

				' For Latitude, any model containing "Replacement" counts as a replacement, while
				' Windquest needs the exact text "Replacement".
				If blnIsDHGroup Then
					If blnIsLatitude And Not strModel.Contains("Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude DH Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsWindquest And Not (strModel = "Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Windquest DH Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsLatitude And (strModel.Contains("Replacement") Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Replcmnt DH Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					ElseIf blnIsWindquest And (strModel = "Replacement" Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Windquest Replcmnt DH Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
				End If

				' Single-hung vinyl uses the SH-SS rates. A radius head scales the result by the
				' multiplier row named for DH.
				If blnIsSHGroup Then
					If blnIsLatitude And Not (strModel = "Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude SH Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsWindquest And Not (strModel = "Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Windquest SH Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsLatitude And (strModel = "Replacement" Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Replcmnt SH-SS Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					ElseIf blnIsWindquest And (strModel = "Replacement" Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Windquest Replcmt SH-SS Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
					If blnIsRadiusHead Then
						dblScreenPrice *= DataAccess.LookupPricingAttr("Radius Multiplier - Vinyl DH", "0", strYes, "", intPriceBookID)
					End If
				End If

				' Only Latitude has double slider rows here, so a Windquest double slider gets no
				' price in this block.
				If blnIsDoubleSlider Then
					If blnIsLatitude And Not strModel.Contains("Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude DS Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsLatitude And (strModel.Contains("Replacement") Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Replcmnt DS-TS Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
				End If

				If blnIsSingleSlider Then
					If blnIsLatitude And Not (strModel = "Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude SS Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsWindquest And Not (strModel = "Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Windquest SS Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsLatitude And (strModel = "Replacement" Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Replcmnt SH-SS Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					ElseIf blnIsWindquest And (strModel = "Replacement" Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Windquest Replcmt SH-SS Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
				End If

				' The triple slider table is priced per pair. A loose screen for one side then
				' halves it.
				If blnIsTripleSlider Then
					If blnIsLatitude And Not strModel.Contains("Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Tpl Slider Scrn Pair 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsLatitude And (strModel.Contains("Replacement") Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Replcmnt DS-TS Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
					If blnIsLooseScreen And (blnIsSULeft Or blnIsSURight) Then
						dblScreenPrice /= 2
					End If
				End If

				' Picture sliders use their own pair table at standard size and the SH-SS rate
				' otherwise, with the same one-side halving.
				If blnIsPictureSlider Then
					If blnIsLatitude And Not (strModel = "Replacement") And Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Pic Slider Scrn Pair 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsLatitude And (strModel = "Replacement" Or blnIsOversized) Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Replcmnt SH-SS Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
					If blnIsLooseScreen And (blnIsSULeft Or blnIsSURight) Then
						dblScreenPrice /= 2
					End If
				End If

				' Vinyl exterior doors: a retractable screen uses the one- or two-wide table, and
				' a sliding screen has a single table keyed by nominal size.
				If blnIsExteriorDoor Then
					If strHardwareAccessoriesScreen = "Retractable Screen" Then
						If blnIsOneWide Then
							dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Swing Dr Retr. (1wd) 2014", "0", strNominalSize, "", intPriceBookID)
						ElseIf blnIsTwoWide Then
							dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Swing Dr Retr. (2wd) 2014", "0", strNominalSize, "", intPriceBookID)
						End If
					End If
					If strHardwareAccessoriesScreen = "Sliding Screen" Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Swing Dr Sliding Scrn 2014", "0", strNominalSize, "", intPriceBookID)
					End If
				End If

				' Latitude sliding doors pick a table by width and remodel size. A four-wide loose
				' single-side screen is half the four-wide table value. Windquest uses a single
				' table.
				If blnIsSlidingDoor Then
					If blnIsLatitude Then
						If blnIsTwoWide Then
							If Not blnIsRemodSize Then
								dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Sliding Patio (2wd) 2014", "0", strNominalSize, "", intPriceBookID)
							ElseIf blnIsRemodSize Then
								dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Sliding Patio Remod 2014", "0", strNominalSize, "", intPriceBookID)
							End If
						ElseIf blnIsFourWide Then
							If blnIsCompleteUnit Or blnIsSULeftandRight And blnIsLooseScreen Then
								dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Sliding Patio (4wd) 2014", "0", strNominalSize, "", intPriceBookID)
							ElseIf blnIsLooseScreen And (blnIsSULeft Or blnIsSURight) Then
								dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Sliding Patio (4wd) 2014", "0", strNominalSize, "", intPriceBookID) / 2
							End If
						End If
						' The special-size multiplier applies after whichever Latitude table ran,
						' and the result is rounded upward on a step of 1.
						If blnIsCustomSizeUnit Then
							dblScreenPrice *= DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Sliding Special Size 2014", "0", strYes, "", intPriceBookID)
							dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
						End If
					ElseIf blnIsWindquest Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Windquest Sliding Patio Screen 2014", "0", strNominalSize, "", intPriceBookID)
					End If
				End If

				' Oversized basement units reuse the SH-SS rough-opening rate.
				If blnIsBasement Then
					If Not blnIsOversized Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Basement Screen 2014", "0", strNominalSize, "", intPriceBookID)
					ElseIf blnIsOversized Then
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Screen - Vinyl Latitude Replcmnt SH-SS Deduct 2014", "0", strYes, "", intPriceBookID)
						dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
					End If
				End If

				' For 4500 units this replaces earlier prices with a table keyed by the screen
				' answer. The ElseIf order gives tilt-turn priority over tilt-slide and exterior
				' door.
				If blnIs4500 Then
					If blnIsTiltTurn Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - 4500 Tilt Turn 2014", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
					ElseIf blnIsTiltSlideDoor Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - 4500 Tilt Slide 2014", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
					ElseIf blnIsExteriorDoor Then
						dblScreenPrice = DataAccess.LookupPricingAttr("Screen - 4500 Exterior Door 2014", "0", strHardwareAccessoriesScreen, "", intPriceBookID)
					End If
				End If

				' And binds tighter than Or: this runs for every Forgent unit, or for 4500 units
				' that are FSCS or sliding doors. It overrides earlier vinyl prices when a branch
				' inside assigns.
				If blnIsForgent Or blnIs4500 And (blnIsFSCSSlidingDoor Or blnIsSlidingDoor) Then
					strProductCode = ""
					strModelCode = ""
					' Product and model codes become the third and fourth lookup keys. Casements
					' and awnings with a model other than the two Glastra options keep an empty
					' model code.
					If blnIsCasement Or blnIsAwning Then
						strProductCode = "CSAW"
						If strModel = "Glastra/Wood" Then
							strModelCode = "WDGL"
						ElseIf strModel = "Glastra" Then
							strModelCode = "GL"
						End If
					ElseIf blnIsDoubleHung Or blnIsForgentSlidingWindow Then
						strProductCode = "DH"
						strModelCode = "-"
					ElseIf blnIsForgentTripleSlidingWindow Then
						strProductCode = "TPL"
						strModelCode = "-"
					ElseIf blnIsFSCSSlidingDoor Or blnIsSlidingDoor Then
						strProductCode = "FSCSD"
						strModelCode = "-"
					End If
					If strHardwareAccessoriesScreen = "No Screen" Then
						' No Screen is the rough-opening measure times the rate from the BetterVue
						' Fiberglass row, not zero.
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("BetterVue Fiberglass", "1681", strProductCode, strModelCode, intPriceBookID)
					ElseIf blnIsLooseScreen Then
						' A loose screen uses the mesh type answer in place of the model code and
						' is halved for a single side.
						dblScreenPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr("Loose Screen", "1681", strProductCode, strScreenMeshType, intPriceBookID)
						If blnIsSULeft Or blnIsSURight Then
							dblScreenPrice /= 2
						End If
					ElseIf strHardwareAccessoriesScreen = "Half Screen" Then
						' A half screen replaces the model code with None or Film according to the
						' film frame color, and is priced on rough-opening width.
						If strExtFilmFrameColor = "None" Then
							strModelCode = "None"
						Else
							strModelCode = "Film"
						End If
						dblScreenPrice = dblROWidth * DataAccess.LookupPricingAttr("Half Screen", "1681", strProductCode, strModelCode, intPriceBookID)
					End If
					' Rounding on a step of 1 runs even when no branch above assigned, so it also
					' rounds the price left by earlier vinyl blocks.
					dblScreenPrice = MathHelpers.Round(dblScreenPrice, 1, GeneralMath.RoundDirection.Up)
				End If
			End If

			' Parentheses group the four mesh choices, with fiberglass excluded for vinyl doors.
			' The whole group requires the new-screen routine to be off.
			If (strScreenMeshType = "Fiberglass" And Not (blnIsVinyl And blnIsDoor) Or strScreenMeshType = "Charcoal Aluminum" Or strScreenMeshType = "Brite Coat Aluminum" Or strScreenMeshType = "UltraVue Fiberglass") And Not blnRunNewScreen Then
				If Not blnIsVinyl Then
					' Non-vinyl mesh is the screen area times the mesh rate, rounded upward on
					' 0.1.
					dblScreenMeshPrice = dblSqFtAreaScreen * DataAccess.LookupPricingAttr("Screen - Mesh Type 2017", "0", strScreenMeshType, "", intPriceBookID)
					dblScreenMeshPrice = MathHelpers.Round(dblScreenMeshPrice, 0.1, GeneralMath.RoundDirection.Up)
				ElseIf blnIsVinyl And Not (blnIsFSCSSlidingDoor Or blnIsForgent) Then
					' Vinyl: a full screen uses rough-opening square feet and a half screen uses
					' half of it. A sliding door uses the screen area. A half screen on a sliding
					' door takes the half branch because it is tested first.
					If Not (strHardwareAccessoriesScreen = "Half Screen") And Not blnIsSlidingDoor Then
						dblScreenMeshPrice = dblRoughOpeningFt * DataAccess.LookupPricingAttr("Screen - Mesh Type Vinyl 2014", "0", strScreenMeshType, "", intPriceBookID)
						dblScreenMeshPrice = MathHelpers.Round(dblScreenMeshPrice, 0.1, GeneralMath.RoundDirection.Up)
					ElseIf strHardwareAccessoriesScreen = "Half Screen" Then
						dblScreenMeshPrice = dblRoughOpeningFt / 2 * DataAccess.LookupPricingAttr("Screen - Mesh Type Vinyl 2014", "0", strScreenMeshType, "", intPriceBookID)
						dblScreenMeshPrice = MathHelpers.Round(dblScreenMeshPrice, 0.1, GeneralMath.RoundDirection.Up)
					ElseIf blnIsSlidingDoor Then
						dblScreenMeshPrice = dblSqFtAreaScreen * DataAccess.LookupPricingAttr("Screen - Mesh Type Vinyl 2014", "0", strScreenMeshType, "", intPriceBookID)
						dblScreenMeshPrice = MathHelpers.Round(dblScreenMeshPrice, 0.1, GeneralMath.RoundDirection.Up)
					End If
				ElseIf blnIsForgent And Not blnIsLooseScreen Or blnIsFSCSSlidingDoor And blnIs4500 Then
					' Codes as in the Forgent price block, except that triple sliding windows use
					' DH instead of TPL here.
					strMeshProductCode = ""
					strMeshModelCode = ""
					If blnIsCasement Or blnIsAwning Then
						strMeshProductCode = "CSAW"
						If strModel = "Glastra/Wood" Then
							strMeshModelCode = "WDGL"
						ElseIf strModel = "Glastra" Then
							strMeshModelCode = "GL"
						End If
					ElseIf blnIsDoubleHung Or blnIsForgentSlidingWindow Or blnIsForgentTripleSlidingWindow Then
						strMeshProductCode = "DH"
						strMeshModelCode = "-"
					ElseIf blnIsFSCSSlidingDoor Then
						strMeshProductCode = "FSCSD"
						strMeshModelCode = "-"
					End If
					' Forgent and 4500 FSCS mesh is the rough-opening measure times the rate for
					' the mesh type, product code and model code.
					dblScreenMeshPrice = dblRoughOpeningUI * DataAccess.LookupPricingAttr(strScreenMeshType, "1681", strMeshProductCode, strMeshModelCode, intPriceBookID)
					dblScreenMeshPrice = MathHelpers.Round(dblScreenMeshPrice, 0.1, GeneralMath.RoundDirection.Up)
				End If
				' And binds tighter than Or, so the mesh price doubles when any one listed case
				' holds. These include triple, picture, triple sliding, quad sliding with AFFA,
				' French push-out swinging, full four-wide sliding doors, AFA hinging and Double
				' Sliding Screen.
				If blnIsTripleSlider Or blnIsPictureSlider Or blnIsTripleSliding Or blnIsQuadSliding And strHinging = "AFFA" Or strModel = "Push Out" And strHardwareAccessoriesScreen = "Swinging Screen" And blnIsFrenchCasement Or blnIsFourWide And blnIsSlidingDoor And (blnIsCompleteUnit Or blnIsLooseScreen And blnIsSULeftandRight) Or strHinging = "AFA" Or strHardwareAccessoriesScreen = "Double Sliding Screen" Then
					dblScreenMeshPrice *= 2
				End If
				' Halved again for a one-side loose screen on the multi-panel sliders, so a 40
				' mesh doubled to 80 returns to 40.
				If (blnIsTripleSlider Or blnIsPictureSlider Or blnIsTripleSliding Or blnIsQuadSliding) And blnIsLooseScreen And (blnIsSULeft Or blnIsSURight) Then
					dblScreenMeshPrice /= 2
				End If
			End If

			' The applied price for non-vinyl retractable screens with Screen(s) Applied set to
			' Yes. Push-out units qualify only when the recessed-head answer is No or empty.
			If Not blnIsVinyl And strHardwareAccessoriesScreen = "Retractable Screen" And strScreenApplied = "Yes" Then
				If strModel.Contains("Push Out") And (strRetractableScreen = "No" Or strRetractableScreen = "") Then
					dblScreenAppliedPrice = DataAccess.LookupPricingAttr("Screen - Applied - Retractable Push Out 2017", "0", strYes, "", intPriceBookID)
				ElseIf strModel.Contains("Crank Out") Or strModel = "Sterling" Or strModel = "XL Sterling" Then
					dblScreenAppliedPrice = DataAccess.LookupPricingAttr("Screen - Applied - Retractable Crank Out 2017", "0", strYes, "", intPriceBookID)
				End If
			End If

			If Not blnIsForgent Then
				' And binds tighter than Or: Latitude units without applied screens (except
				' four-wide sliding doors), or any loose vinyl screen, get the vinyl loose amount.
				' It replaces any applied price set just above.
				If blnIsLatitude And strScreenApplied = "No" And Not (blnIsSlidingDoor And blnIsFourWide) Or blnIsVinyl And blnIsLooseScreen Then
					dblScreenAppliedPrice = DataAccess.LookupPricingAttr("Screen - Vinyl Loose 2014", "0", strYes, "", intPriceBookID)
				End If
				' Doubled for triple and picture sliders and four-wide doors. The next step halves
				' it back for a one-side loose slider screen.
				If blnIsTripleSlider Or blnIsPictureSlider Or blnIsFourWide And blnIsDoor Then
					dblScreenAppliedPrice *= 2
				End If
				If blnIsLooseScreen And (blnIsTripleSlider Or blnIsPictureSlider) And (blnIsSULeft Or blnIsSURight) Then
					dblScreenAppliedPrice /= 2
				End If
			End If

			' The radius surcharge is non-vinyl only and applies to radius-head units.
			If Not blnIsVinyl Then
				If blnIsRadiusHead Then
					' And binds tighter than Or: full-screen hung units, loose screens other than
					' half screens, or vent casements with arch or eyebrow shape.
					If (blnIsDoubleHung Or blnIsSingleHung) And strHardwareAccessoriesScreen = "Full Screen" Or blnIsLooseScreen And Not (strHardwareAccessoriesScreen = "Half Screen") Or blnIsVentCSGroup And (oWindow.Shape = WindowTypes.Arch Or oWindow.Shape = WindowTypes.Eyebrow) Then
						dblRadiusPrice = DataAccess.LookupPricingAttr("Screen - Non-Vinyl Radius Screen Add 2017", "0", strYes, "", intPriceBookID)
						' The radius add is doubled for French push-out casements with a swinging
						' screen, matching the mesh doubling above for the same case.
						If blnIsFrenchCasement And strHardwareAccessoriesScreen = "Swinging Screen" And strModel = "Push Out" Then
							dblRadiusPrice *= 2
						End If
					ElseIf blnIsVentCSGroup And blnIsGothic Then
						' Gothic vent casements that fail the radius condition get the Gothic add
						' instead.
						dblRadiusPrice = DataAccess.LookupPricingAttr("Screen - Non-Vinyl Gothic Screen Add 2017", "0", strYes, "", intPriceBookID)
					End If
				End If
			End If

			' Only the component named by strReturn leaves the function. An unmatched key falls
			' through, and the function returns 0.
			Select Case strReturn
				Case "Screen Price"
					Return dblScreenPrice
				Case "Anodized Screen Price"
					Return dblAnodizedScreenPrice
				Case "Screen Prep Price"
					Return dblScreenPrepPrice
				Case "No Screen Prep Price"
					Return dblNoScreenNoPrepPrice
				Case "Ultra Screen Price"
					Return dblUltraScreenPrice
				Case "Wood Wrap Screen Price"
					Return dblWoodWrapPrice
				Case "Screen Mesh Price"
					Return dblScreenMeshPrice
				Case "Screen Applied Price"
					Return dblScreenAppliedPrice
				Case "Radius Screen Price"
					Return dblRadiusPrice
			End Select
		End If


		'+++++++++++++++++++++++++++++++++++++++++END OF SCREEN PRICING+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
	End Function

End Class
