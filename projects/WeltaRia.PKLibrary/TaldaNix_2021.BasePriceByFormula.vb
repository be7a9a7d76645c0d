' Computes the base price of one window or door unit inside a pricing library. It first classifies
' the unit with a long run of shared predicate calls and reads its configuration answers and box
' or rough-opening measurements into locals. It then routes the unit to a named formula, a
' width-by-height table or an attribute table, and layers base, per-foot and square-foot charges
' and multipliers on top. Many of the flags captured at the start are changed along the way, so
' later branches see corrected values, and the order of the branches decides which price wins.
' Apart from the zero exits, one early return for direct sets and the bIsForgent branch, every
' path ends in one rounding step before the value is returned.
Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary

    ' Get Base Price By Formula
    Private Function BasePriceByFormula(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        ' curBasePrice is the running price that every stage below reads, adds to, multiplies or
        ' replaces. It starts at 0, so a unit that matches none of the pricing branches reaches
        ' the final rounding with 0.
        Dim curBasePrice As Single = 0
        Dim fReturnPrice As Single = 0
        Dim returnCode As Data.PricingReturnCodes
        ' SashSplit stays 0 unless the window carries a Sash Split dimension. The DH branches test
        ' it for exactly 0.5, which a Single stores exactly, so an even split matches and a
        ' missing dimension (0) falls into the uneven-split branches instead.
        Dim SashSplit As Single = 0
        Dim curOem As Single = 0
        Dim curGeoVentBase As Single = 0
        Dim curGenField As Single = 0
        Dim curWindow As Window
        curWindow = oWindow
        Dim base_price_by_formula As Boolean
        ' The formula-pricing switch is read first because nothing else in the method matters when
        ' it is off.
        base_price_by_formula = CSSharedFunctions.CC_UseFormulaBasedPricing(oWindow)

        ' Not binds tighter than Or, so this reads (formula pricing off) Or (other shape). Exit
        ' Function in a Function leaves the Single default of 0 as the result, so these units get
        ' no base price from this method.
        If Not base_price_by_formula Or CSSharedFunctions.CC_IsOtherShape(oWindow) Then
            Exit Function
        End If

        Dim bIsComponentPartKit As Boolean
        bIsComponentPartKit = CSSharedFunctions.CC_IsComponentPartKit(oWindow)
        ' Component part kits of the series named in this test also leave with 0, before any
        ' measurement or lookup runs.
        If bIsComponentPartKit = True And oWindow.SeriesName = "VistaLuxe Collection" Then
            Exit Function
        End If

        Dim iPriceBookID As Integer
        ' The price book ID taken from the window's library object is passed to every attribute
        ' and dimension lookup below, so all rates, multipliers and table prices for one call come
        ' from the same book.
        iPriceBookID = GetPriceBookID(oWindow.LibraryObject)

        Dim bNewCSBase As Boolean
        ' All the predicate results from here on are captured once, before any branch runs.
        ' Several are changed later, for example bIsOversized, bIsDHProduct, bIsStandardRoundTop
        ' and bIsMultiWideCasementPricingByFormula, and every later test reads these local copies,
        ' not fresh calls.
        bNewCSBase = CSSharedFunctions.CC_RunNewCSBase(oWindow)

        Dim bIsCustomSizeUnit As Boolean
        bIsCustomSizeUnit = CSSharedFunctions.CC_IsCustomSizeUnit(oWindow)

        Dim bIsCustomHeightUnit As Boolean
        bIsCustomHeightUnit = CSSharedFunctions.CC_IsCustomHeightUnit(oWindow)

        Dim bIsOversized As Boolean
        bIsOversized = CSSharedFunctions.CC_IsOversized(oWindow)

        Dim bIsRemodSize As Boolean
        bIsRemodSize = CSSharedFunctions.CC_IsRemodSize(oWindow)

        Dim bIsOversizedOWClassic As Boolean
        bIsOversizedOWClassic = CSSharedFunctions.CC_IsOversizedOWClassic(oWindow)

        Dim bIsOversizedMajestaDH As Boolean
        bIsOversizedMajestaDH = CSSharedFunctions.CC_IsOversizedMajestaDH(oWindow)

        Dim bIsVinyl As Boolean
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)

        Dim bIsCasementProduct As Boolean
        bIsCasementProduct = CSSharedFunctions.CC_IsCasementProduct(oWindow)

        Dim bIsDHProduct As Boolean
        bIsDHProduct = CSSharedFunctions.CC_IsDHProduct(oWindow)

        Dim bIsCasement As Boolean
        bIsCasement = CSSharedFunctions.CC_IsCasement(oWindow)

        Dim bIsAwning As Boolean
        bIsAwning = CSSharedFunctions.CC_IsAwning(oWindow)

        Dim bIsFrenchCasement As Boolean
        bIsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(oWindow)

        Dim bIsCasementAwningPicture As Boolean
        bIsCasementAwningPicture = CSSharedFunctions.CC_IsCasementAwningPicture(oWindow)

        Dim bIsCasementAwningTransom As Boolean
        bIsCasementAwningTransom = CSSharedFunctions.CC_IsCasementAwningTransom(oWindow)

        Dim bIsInswingCasement As Boolean
        bIsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(oWindow)

        Dim bIsInswingFrenchCasement As Boolean
        bIsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(oWindow)

        Dim bIsCasementTransomPicture As Boolean
        bIsCasementTransomPicture = CSSharedFunctions.CC_IsCasementTransomPicture(oWindow)

        Dim bIsOversizedCsPricedAsPicture As Boolean
        bIsOversizedCsPricedAsPicture = CSSharedFunctions.CC_IsOversizedCsPricedAsPicture(oWindow)

        Dim bIsSashKit As Boolean
        bIsSashKit = CSSharedFunctions.CC_IsSashKit(oWindow)

        Dim bIsDoubleSingleHungTransom As Boolean
        bIsDoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(oWindow)

        Dim bIsDoubleHung As Boolean
        bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(oWindow)

        Dim bIsSingleHung As Boolean
        bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(oWindow)

        Dim bIsPocketWindow As Boolean
        bIsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(oWindow)

        Dim bIsDoubleSingleHungStudio As Boolean
        bIsDoubleSingleHungStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWindow)

        Dim bIsDoubleSlider As Boolean
        bIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oWindow)

        Dim bIsTripleSlider As Boolean
        bIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oWindow)

        Dim bIsMajestaDH As Boolean
        bIsMajestaDH = CSSharedFunctions.CC_IsMajestaDH(oWindow)

        Dim bIsMagnumProduct As Boolean
        bIsMagnumProduct = CSSharedFunctions.CC_IsMagnumProduct(oWindow)

        Dim bIsOWClassic As Boolean
        bIsOWClassic = CSSharedFunctions.CC_IsOWClassic(oWindow)

        Dim bIsForgent As Boolean
        bIsForgent = CSSharedFunctions.CC_IsForgent(oWindow)

        Dim bIsTiltTurn As Boolean
        bIsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(oWindow)

        Dim bIsFoldingDoorOrWindow As Boolean
        bIsFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)

        Dim bIsInteriorDoor As Boolean
        bIsInteriorDoor = CSSharedFunctions.CC_IsInteriorDoor(oWindow)

        Dim bIsExteriorDoor As Boolean
        bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)

        Dim bIsSwingingDoorTransom As Boolean
        bIsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)

        Dim bIsSlidingDoor As Boolean
        bIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)

        Dim bIsSlidingDoorTransom As Boolean
        bIsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(oWindow)

        Dim bIsCasementBay As Boolean
        bIsCasementBay = CSSharedFunctions.CC_IsCasementBay(oWindow)

        Dim bIsCasementBow As Boolean
        bIsCasementBow = CSSharedFunctions.CC_IsCasementBow(oWindow)

        Dim bIsDoubleHungBay As Boolean
        bIsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(oWindow)

        Dim bIsSingleHungBay As Boolean
        bIsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(oWindow)

        Dim bIsStudioOfDHSHBay As Boolean
        bIsStudioOfDHSHBay = CSSharedFunctions.CC_IsStudioOfDHSHBay(oWindow)

        Dim bIsPictureOfCSBay As Boolean
        bIsPictureOfCSBay = CSSharedFunctions.CC_IsPictureOfCSBay(oWindow)

        Dim bIsStandardRoundTop As Boolean
        bIsStandardRoundTop = CSSharedFunctions.CC_IsStandardRoundTop(oWindow)

        Dim bIsSpecialRadius As Boolean
        bIsSpecialRadius = CSSharedFunctions.CC_IsSpecialRadius(oWindow)

        Dim bIsSpecialGeoStat As Boolean
        bIsSpecialGeoStat = CSSharedFunctions.CC_IsSpecialGeoStat(oWindow)

        Dim bIsSpecialGeoVent As Boolean
        bIsSpecialGeoVent = CSSharedFunctions.CC_IsSpecialGeoVent(oWindow)

        Dim bIsSpecialGeo As Boolean
        bIsSpecialGeo = CSSharedFunctions.CC_IsSpecialGeo(oWindow)

        Dim bIsStandardSizeBow As Boolean
        bIsStandardSizeBow = CSSharedFunctions.CC_IsStandardSizeBow(oWindow)

        Dim bIsStandardSizeBay As Boolean
        bIsStandardSizeBay = CSSharedFunctions.CC_IsStandardSizeBay(oWindow)

        Dim bIsFrenchCSpricedAsCS As Boolean
        bIsFrenchCSpricedAsCS = CSSharedFunctions.CC_IsFrenchCSpricedAsCS(oWindow)

        Dim bIsInswgCSpricedAsCS As Boolean
        bIsInswgCSpricedAsCS = CSSharedFunctions.CC_IsInswgCSpricedAsCS(oWindow)

        Dim bIsMultiWideCasementPricingByFormula As Boolean
        bIsMultiWideCasementPricingByFormula = CSSharedFunctions.CC_MultiWideCasementPricingByFormula(oWindow)

        Dim bIsDHStudioSameSizeAsDH As Boolean
        bIsDHStudioSameSizeAsDH = CSSharedFunctions.CC_IsDHStudioSameSizeAsDH(oWindow)

        Dim bIsSpecialRaisedPanelDoor As Boolean
        bIsSpecialRaisedPanelDoor = CSSharedFunctions.CC_IsSpecialRaisedPanelDoor(oWindow)

        Dim bRadiusStdWidthDeduct As Boolean
        bRadiusStdWidthDeduct = CSSharedFunctions.CC_RadiusStdWidthDeduct(oWindow)

        Dim bNeedStdRadiusAdd As Boolean
        bNeedStdRadiusAdd = CSSharedFunctions.CC_NeedStdRadiusAdd(oWindow)

        Dim bIsApprovedOctagonVent As Boolean
        bIsApprovedOctagonVent = CSSharedFunctions.CC_IsApprovedOctagonVent(oWindow)

        Dim bIsDirectSet As Boolean
        bIsDirectSet = CSSharedFunctions.CC_IsDirectSet(oWindow)

        Dim bIsVistaLuxeDirectSet As Boolean
        bIsVistaLuxeDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(oWindow)

        Dim bIsCompleteUnit As Boolean
        bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)

        Dim bIsLooseFrame As Boolean
        bIsLooseFrame = CSSharedFunctions.CC_IsLooseFrame(oWindow)

        Dim bIsLooseSash As Boolean
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)

        Dim bIsSUAll As Boolean
        bIsSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)

        Dim bIsQuarterRound As Boolean
        bIsQuarterRound = CSSharedFunctions.CC_IsQuarterRound(oWindow)

        Dim bIsHalfRound As Boolean
        bIsHalfRound = CSSharedFunctions.CC_IsHalfRound(oWindow)

        Dim bIsEllipse As Boolean
        bIsEllipse = CSSharedFunctions.CC_IsEllipse(oWindow)

        Dim bIsOval As Boolean
        bIsOval = CSSharedFunctions.CC_IsOval(oWindow)

        Dim bIsFullCircleOval As Boolean
        bIsFullCircleOval = CSSharedFunctions.CC_IsFullCircleOval(oWindow)

        Dim bIsGothic As Boolean
        bIsGothic = CSSharedFunctions.CC_IsGothic(oWindow)

        Dim bIsRectangle As Boolean
        bIsRectangle = CSSharedFunctions.CC_IsRectangle(oWindow)

        Dim strSize As String
        ' strSize holds the nominal size answer. The literal Oversized acts as a mode switch
        ' throughout the method, and the method rewrites strSize itself further down, setting it
        ' to Oversized for some door transoms or to a single space when an oversized rectangle is
        ' priced as a normal size.
        strSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")

        Dim sglass As String
        sglass = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")

        Dim sPricingLookup As String
        ' sPricingLookup is the key for most multiplier, per-square-foot and per-foot lookups that
        ' are not keyed by series ID, shape ID or model, so those rows are selected per
        ' pricing-lookup value.
        sPricingLookup = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")

        Dim sUnitModel As String
        sUnitModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        Dim scenter_pic As String
        scenter_pic = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "")

        Dim sFrameMaterial As String
        ' sFrameMaterial takes the Frame Type answer. It is replaced with Sash Set for studios and
        ' casements and when empty, and it is the second key of the geometric base charge and
        ' geometric per-foot lookups and the key of the direct-set multipliers.
        sFrameMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")

        Dim sSashMaterial As String
        sSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")

        Dim sStyle As String
        sStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")

        Dim sPanelThickness As String
        ' sPanelThickness, and sConstructionType read from the Frame Thickness question, are
        ' compared with the 2 1/4 inch literal to trigger the thickness factors on sliding doors,
        ' sliding door transoms and swinging door transoms.
        sPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")

        Dim sConstructionType As String
        sConstructionType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, "")

        Dim sNumSashTransomFrame As String
        sNumSashTransomFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash in Transom Frame", True, "")

        Dim sJamb As String
        ' sJamb holds the Hinging answer. Later branches compare it with the single-letter answers
        ' S, L, R and V and with the words Stationary and AFA, and it is the key of the tilt-turn
        ' per-foot lookup.
        sJamb = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        Dim sFrameType As String
        ' sFrameType holds the Construction Type answer and is used only by the tilt-turn block,
        ' where Finished Frame adds a subsill charge.
        sFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Construction Type", True, "")

        Dim sJambliner As String
        sJambliner = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Jambliner", True, "")

        Dim sScreen As String
        sScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")

        Dim strProfile As String
        strProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Profile", True, "")

        Dim strSeries As String
        Dim strSeriesID As String

        strSeries = oWindow.SeriesName
        strSeriesID = oWindow.SeriesID

        ' sShape joins the series ID and the shape ID with a double pipe, for example series 12
        ' and shape 5 give 12||5. It is the key of the geometric base charge lookups and is
        ' rebuilt when the series ID is replaced for sliding door transoms.
        Dim sShape As Object = strSeriesID & "||" & oWindow.ShapeID

        Dim isCsmtProfileDoorTransom As Boolean
        isCsmtProfileDoorTransom = CSSharedFunctions.CC_CsmtProfileDoorTransom(oWindow)

        Dim bIsOneWide As Boolean
        bIsOneWide = CSSharedFunctions.CC_IsOneWide(oWindow)

        Dim bIsTwoWide As Boolean
        bIsTwoWide = CSSharedFunctions.CC_IsTwoWide(oWindow)

        Dim bIsThreeWide As Boolean
        bIsThreeWide = CSSharedFunctions.CC_IsThreeWide(oWindow)

        Dim bIsFourWide As Boolean
        bIsFourWide = CSSharedFunctions.CC_IsFourWide(oWindow)

        Dim bIsInsulatedGlassUnit As Boolean
        bIsInsulatedGlassUnit = CSSharedFunctions.CC_InsulatedGlassUnit(oWindow)

        Dim bIsFirstOfMultiWideCSByFormula As Boolean
        bIsFirstOfMultiWideCSByFormula = CSSharedFunctions.CC_IsFirstOfMultiWideCSByFormula(oWindow)

        Dim bOnDevServer As Boolean
        bOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)

        Dim box_size_sq_ft As Single 'box size is frame+sash
        Dim box_size_per_ft As Single
        Dim mdh_sashkit_boxsize_perft As Single
        Dim mdh_sashkit_boxsize_sqft As Single
        Dim roughopening_per_ft As Single
        Dim roughopening_sq_ft As Single
        Dim boxsize_width_perft As Single
        Dim boxsize_height_perft As Single

        ' Each measurement comes from a named custom calculation on the shared helper; box size is
        ' frame plus sash, as the inline note says. Per-foot values feed perimeter charges and
        ' square-foot values feed area charges, and the box values become the default multipliers
        ' for those charges.
        box_size_sq_ft = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)
        box_size_per_ft = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", oCommon, oWindow)
        mdh_sashkit_boxsize_perft = CSSharedFunctions.CustomValue("CalculateMDHSashKitBoxSizePerFt", oCommon, oWindow)
        mdh_sashkit_boxsize_sqft = CSSharedFunctions.CustomValue("CalculateMDHSashKitBoxSizeSqFt", oCommon, oWindow)
        roughopening_per_ft = CSSharedFunctions.CustomValue("CalculateRoughOpeningPerFt4Sides", oCommon, oWindow)
        roughopening_sq_ft = CSSharedFunctions.CustomValue("CalculateRoughOpeningSQFt", oCommon, oWindow)
        boxsize_width_perft = CSSharedFunctions.CustomValue("CalculateBoxSizeWidthPerFt", oCommon, oWindow)
        boxsize_height_perft = CSSharedFunctions.CustomValue("CalculateBoxSizeHeightPerFt", oCommon, oWindow)

        Dim isSingleSliding As Boolean
        Dim isDoubleSliding As Boolean
        Dim isTripleSliding As Boolean
        Dim isQuadSliding As Boolean

        isSingleSliding = CSSharedFunctions.CC_IsSingleSliding(oWindow)
        isDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(oWindow)
        isTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oWindow)
        isQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oWindow)

        ' A quad sliding unit is forced into the DH product group so that it enters the DH block
        ' further down, where its sliding branch calls the DH formula.
        If isQuadSliding Then
            bIsDHProduct = True
        End If

        ' Sliding units do not take the oversize paths: the flag is cleared before any branch
        ' reads it, which keeps them on the DH formula and out of the oversize charge build-up
        ' near the end.
        If (isSingleSliding Or isDoubleSliding Or isTripleSliding Or isQuadSliding) And bIsOversized Then
            bIsOversized = False 'since sliding is not oversized
        End If

        Dim boxSizeSqFt As Single
        ' boxSizeSqFt repeats the CalculateBoxSizeSqFt call that filled box_size_sq_ft. It seeds
        ' multiplier_sq_ft here, and the oversize block for the model strings checked there sets
        ' multiplier_sq_ft back to it after other blocks have changed the multiplier.
        boxSizeSqFt = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)
        ' The Sash Split dimension is optional, and this check guards the missing case so that
        ' SashSplit keeps its 0 default.
        If curWindow.Dimensions.Item("Sash Split") IsNot Nothing Then
            SashSplit = curWindow.Dimensions.Item("Sash Split").Value
        End If

        Dim isGeometric As Boolean = False
        Dim shape As GeneralShapeTypes = SharedLibrary.GetGeneralShape(curWindow.Shape)
        ' isGeometric is true only when the shared shape classifier returns SpecialShape. It
        ' selects the geometric variants of the studio and transom charges in the match-profile
        ' part of the oversize model block.
        isGeometric = shape = GeneralShapeTypes.SpecialShape

        Dim curRadiusStdWidthDeduct As Single = 0
        Dim curPFTotal As Single = 0.0
        Dim curSFtotal As Single = 0.0
        Dim pricePerIn As Single = 0
        ' pricePerIn is width plus height, each passed to the rounding helper with step 1 and
        ' direction Up; for example 35.5 by 47.25 gives 36 + 48 = 84. It is the per-inch quantity
        ' for pocket windows and the variable of the XL casement polynomial.
        pricePerIn = SharedLibrary.MathHelpers.Round(oWindow.Width, 1, CommonLibrary.GeneralMath.RoundDirection.Up) + SharedLibrary.MathHelpers.Round(oWindow.Height, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
        Dim bGrillApp As Boolean
        bGrillApp = False
        ' When the GAI value is 20, bGrillApp is set, and the radius base charge, radius per-foot
        ' and radius square-foot lookups switch to their TDL tables. The string literal converts
        ' to True on assignment.
        If curWindow.Grilleapp.GAI = 20 Then bGrillApp = "True"
        ' multiplier and multiplier_sq_ft are the perimeter and area quantities that per-foot and
        ' square-foot rates are multiplied by. They start as the box-size values, and later blocks
        ' swap in rough-opening, sash-kit box, French half-sash, three-wide and height-only
        ' measurements before multiplying.
        Dim multiplier As Single = box_size_per_ft
        Dim multiplier_sq_ft As Single = boxSizeSqFt

        ' Studios, studio units of DH/SH bays and casements key the geometric lookups on Sash Set
        ' as frame material, whatever frame type was answered.
        If bIsDoubleSingleHungStudio = True Or bIsStudioOfDHSHBay = True Or bIsCasement = True Then
            sFrameMaterial = "Sash Set"
        End If

        ' A stationary special-geometric rectangle used as a swinging door transom is treated as
        ' Oversized for the string tests only; bIsOversized keeps the value the predicate
        ' returned.
        If bIsSwingingDoorTransom And strSize <> "Oversized" And bIsSpecialGeoStat And bIsRectangle Then
            strSize = "Oversized"
        End If

        ' A rectangular swinging door transom that matches the inswing door profile is switched to
        ' both oversize forms, the string and the flag, so it reaches the oversize transom charges
        ' and the inswing factor near the end.
        If bIsSwingingDoorTransom And sUnitModel = "Match Inswing Door Profile" And bIsRectangle Then
            strSize = "Oversized"
            bIsOversized = True
        End If

        Dim bIsDoorTransom234Sash1Frame As Boolean
        ' These two door-transom flags split multi-sash transoms: the 3/4 flag keeps two-sash
        ' units out of the two-sash tables, the 2/3/4 flag keeps units out of the plain tables and
        ' routes oversized ones to the multi-wide transom formula.
        bIsDoorTransom234Sash1Frame = CSSharedFunctions.CC_DoorTransom234Sash1Frame(oWindow)

        Dim bIsDoorTransom34Sash1Frame As Boolean
        bIsDoorTransom34Sash1Frame = CSSharedFunctions.CC_DoorTransom34Sash1Frame(oWindow)

        ' A casement/awning transom is not priced by the multi-wide casement formula; clearing the
        ' flag here keeps it out of that branch in the casement block and lets it reach the
        ' transom branches instead.
        If bIsCasementAwningTransom = True Then
            bIsMultiWideCasementPricingByFormula = False
        End If

        ' For sliding door transoms in the series named here, the series ID becomes the literal 27
        ' and sShape is rebuilt from it, so the geometric lookups read that row. strSeries is not
        ' changed, so name-based series tests still see the original series.
        If bIsSlidingDoorTransom = True And strSeries = "VistaLuxe Collection" Then
            strSeriesID = "27"
            sShape = strSeriesID & "||" & oWindow.ShapeID
        End If

        ' Everything from here to the final rounding applies to units that are not bIsForgent;
        ' those are handed to their own formula in the ElseIf at the end of the method.
        If bIsForgent = False Then

            ' Under the new casement base, an oversized rectangle that is not the collection
            ' direct set is priced as a normal size: the flag is cleared and an Oversized size
            ' string becomes a single space, so every later strSize = Oversized test fails for it.
            If bNewCSBase = True And bIsOversized = True And bIsRectangle = True And bIsVistaLuxeDirectSet = False Then
                bIsOversized = False
                If strSize = "Oversized" Then
                    strSize = " "
                End If
            End If
            ' And binds tighter than Or in VB, so this reads: casement product, or
            ' casement-profile door transom, or (the series named here And its direct set).
            If bIsCasementProduct = True Or isCsmtProfileDoorTransom = True Or strSeries = "VistaLuxe Collection" And bIsVistaLuxeDirectSet Then
                Dim number_wide As Single = 1
                ' number_wide defaults to 1 and reads the parent window set's Number Wide answer
                ' only when both the parent and that question exist; AndAlso stops before
                ' LayoutQuestions is touched when there is no parent.
                If Not curWindow.ParentWindowset Is Nothing AndAlso
                   Not curWindow.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing Then
                    number_wide = curWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                End If

                ' Special radius wins over standard round top: when both are set, the round-top
                ' flag is cleared, which also sends the unit through the non-round-top charge
                ' block later instead of the round-top table lookups.
                If bIsSpecialRadius = True And bIsStandardRoundTop = True Then
                    bIsStandardRoundTop = False
                End If

                ' The branches of this chain are tried in order and only the first match sets
                ' curBasePrice; most call the same casement formula and differ only in which mix
                ' of bay, bow, picture, transom, custom size and oversize reaches it. A plain
                ' casement that is none of standard bow, standard bay, oversized priced as
                ' picture, multi-wide by formula, oversized or special radius goes straight to the
                ' formula.
                If bIsCasement = True And bIsStandardSizeBow = False And bIsStandardSizeBay = False And bIsOversizedCsPricedAsPicture = False And bIsMultiWideCasementPricingByFormula = False And bIsOversized <> "True" And bIsSpecialRadius = False Then
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                ElseIf bIsMultiWideCasementPricingByFormula = True And bIsAwning = False And bIsOversized = False And bIsOversizedCsPricedAsPicture = False And bIsCasementBay = False And bIsCasementBow = False Then
                    ' For multi-wide casements priced by formula, only the first unit of the set
                    ' is priced; every other unit leaves with 0, so the price of the whole set
                    ' comes from the one call on the next line.
                    If (bIsFirstOfMultiWideCSByFormula = False) Then
                        Exit Function
                    End If
                    curBasePrice = CSSharedFunctions.CustomValue("MultiWideCasementPricingByFormula", oCommon, oWindow)
                ElseIf (bIsCasementBay = True And bIsPictureOfCSBay = False And bIsStandardSizeBay = False And bIsOversized <> "True" And bIsOversizedCsPricedAsPicture = False) Or (bIsCasementBow = True And bIsStandardSizeBow = False And bIsOversized <> "True") Then 'bay is not standard it is framed.
                    ' Non-standard casement bays that are not the bay's picture unit, and
                    ' non-standard bows, are framed units when not oversized, as the inline note
                    ' says, and take the casement formula.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsFrenchCasement = True And bIsFrenchCSpricedAsCS = True And bIsOversized = False) Then
                    ' French casements priced as casements take the formula price and then a
                    ' multiplier keyed by pricing lookup; for example a formula price of 400 with
                    ' a factor of 1.8 gives 720.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                    Dim FCFactor As Single
                    FCFactor = DataAccess.LookupPricingAttr("French CS Oversized Multiplier 2017", "0", sPricingLookup, "", iPriceBookID)
                    curBasePrice = curBasePrice * FCFactor
                ElseIf (bIsFrenchCasement = True And bIsOversized <> "True") Then
                    ' Other French casements that are not oversized keep the formula price with no
                    ' multiplier.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                ElseIf ((bIsCasementAwningPicture = True Or bIsPictureOfCSBay = True) Or bIsOversizedCsPricedAsPicture = True) And bIsSpecialRadius = False Then
                    ' Picture units, bay picture units and oversized casements priced as pictures
                    ' pass through three sub-cases that all call the same formula. A unit that
                    ' meets none of them, for example a non-bay picture sized Oversized that is
                    ' not priced as a picture, keeps a price of 0 at this step and is priced by
                    ' the geometric charges later.
                    If ((strSize <> "Oversized" Or bIsOversizedCsPricedAsPicture) And ((bIsCasementBay = False And bIsCustomSizeUnit = False) Or (bIsCasementBay = True And bIsPictureOfCSBay = True And bIsStandardSizeBay = False))) Then
                        curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                    ElseIf ((strSize <> "Oversized" Or bIsOversizedCsPricedAsPicture) And bIsCasementBay = False And bIsCustomSizeUnit = True) Then
                        curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                    ElseIf (bIsCasementBay = True And bIsStandardSizeBay = False And ((scenter_pic = "Yes" And strSize <> "Oversized") Or bIsOversizedCsPricedAsPicture)) Then
                        curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                    End If
                ElseIf bIsCasementAwningTransom = True And bIsSpecialRadius = False And bIsCustomSizeUnit = False Then
                    ' Standard-size casement/awning transoms take the formula unless sized
                    ' Oversized; oversized ones get their price from the geometric base, per-foot
                    ' and square-foot charges later.
                    If strSize <> "Oversized" Then curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                ElseIf bIsCasementAwningTransom = True And bIsSpecialRadius = False And bIsCustomSizeUnit = True Or bIsVistaLuxeDirectSet = True Then
                    ' This branch is grouped as (transom And not special radius And custom size)
                    ' Or the collection direct set, so that direct set enters here whatever its
                    ' product type, if no earlier branch claimed it. Inside, the formula runs when
                    ' not Oversized or when a new-base rectangle is a direct set.
                    If strSize <> "Oversized" Or (bNewCSBase = True And bIsRectangle = True And (bIsDirectSet = True Or bIsVistaLuxeDirectSet = True)) Then

                        curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                        ' Under the new casement base a rectangular direct set returns the formula
                        ' price at once, skipping every later adjustment, the thickness factors
                        ' and the final rounding.
                        If bNewCSBase = True And bIsRectangle = True And bIsDirectSet = True Then
                            Return curBasePrice
                        End If
                    End If
                ElseIf bIsAwning = True And bIsSpecialRadius = False Then
                    ' An awning that is not a special radius and not Oversized takes the casement
                    ' formula whether or not it is custom size; both inner arms make the same
                    ' call.
                    If strSize <> "Oversized" Then
                        If bIsCustomSizeUnit = False Then
                            curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                        ElseIf bIsCustomSizeUnit = True Then
                            curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                        End If
                    End If
                ElseIf (bIsInswingCasement = True And bIsInswgCSpricedAsCS = True) Then
                    ' Inswing casements priced as casements take the formula only in the series
                    ' compared here; in any other series the price is left unchanged at this step.
                    If strSeries = "Heritage Series" Then
                        curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                    End If
                ElseIf (bIsInswingCasement = True And sJamb = "S" And (oWindow.Width > 24.5 Or oWindow.Height > 72)) Then
                    ' A stationary-hinged inswing casement wider than 24.5 or taller than 72 uses
                    ' the oversized inswing formula; for example a unit 26 wide by 60 high
                    ' qualifies on width alone.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnOversizedInswingCSBasePrice", oCommon, oWindow)
                ElseIf (bIsInswingCasement = True) Then
                    ' The remaining inswing casements read a width-by-height price table, but only
                    ' in the series compared here.
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageInswingCSBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf (bIsInswingFrenchCasement = True And bIsInswgCSpricedAsCS = False And
                    oWindow.Height <= 72) Then

                    ' Inswing French casements up to 72 high read the dedicated French table when
                    ' not priced as casements and the general casement table when they are; taller
                    ' ones match neither branch and keep the price unchanged.
                    If strSeries = "Heritage Series" Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageInswgFrenchCSBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf (bIsInswingFrenchCasement = True And bIsInswgCSpricedAsCS = True And
                     oWindow.Height <= 72) Then

                    If strSeries = "Heritage Series" Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageCSBasePrices2 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf isCsmtProfileDoorTransom = True And bIsSpecialRadius = False Then
                    ' A casement-profile door transom that is not a special radius takes the
                    ' casement formula as the last arm of the chain.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                End If
            End If
            ' Pocket windows are priced per inch: a rate keyed by pricing lookup times pricePerIn;
            ' a rate of 3 with pricePerIn 84 gives 252. This runs after the casement chain and
            ' replaces any price it set.
            If bIsPocketWindow = True Then
                Dim rateperin As Object
                rateperin = DataAccess.LookupPricingAttr("Pocket DH Base Charge 2017", "0", sPricingLookup, "", iPriceBookID)
                curBasePrice = rateperin * pricePerIn
            End If


            ' DH products, including quad sliders forced in above, that are neither oversized nor
            ' special radius are priced in this chain; the first matching branch sets the price.
            If bIsDHProduct = True And bIsOversized = False And bIsSpecialRadius = False Then
                ' And binds tighter than Or, so this reads (DH or SH with an even 0.5 split, not
                ' bIsMajestaDH and not the two model strings excluded) Or (a non-standard DH/SH
                ' bay that is not its studio unit).
                If (bIsDoubleHung = True Or bIsSingleHung = True) And (SashSplit = 0.5) And bIsMajestaDH = False And sUnitModel <> "Magnum" And sUnitModel <> "Old World Classic" Or (bIsDoubleHungBay = True Or bIsSingleHungBay = True) And bIsStandardSizeBay = False And bIsStudioOfDHSHBay = False Then
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsDoubleSingleHungStudio = True And (bIsDHStudioSameSizeAsDH = True And strSeries <> "Classic Series")) Then
                    ' A DH studio sized like a DH outside the series compared here takes the DH
                    ' formula and then a multiplier keyed by pricing lookup.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                    ' The inner test repeats the outer one and adds not special geo (special
                    ' radius was excluded by the block), so a geometric studio keeps the formula
                    ' price without the multiplier; for example 300 × 1.15 gives 345 for a
                    ' rectangular one.
                    If strSeries <> "Classic Series" And bIsDoubleSingleHungStudio = True And
                    bIsSpecialRadius = False And bIsSpecialGeo = False And bIsDHStudioSameSizeAsDH = True Then
                        Dim SeriesFactor = DataAccess.LookupPricingAttr("DHStudio Priced As DH Multiplier 2017", "0", sPricingLookup, "", iPriceBookID)
                        curBasePrice = curBasePrice * SeriesFactor
                    End If
                ElseIf (bIsSashKit = True And bIsMagnumProduct = False And SashSplit = 0.5) Then
                    ' Sash kits with an even split that are not bIsMagnumProduct take the DH
                    ' formula.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsDoubleHung = True Or bIsSingleHung = True) And (sUnitModel <> "Old World Classic" And sUnitModel <> "Magnum" And sUnitModel <> "Majesta") And bIsCustomHeightUnit = False And SashSplit <> 0.5 Then
                    ' Uneven-split DH/SH units outside the three model strings take the formula
                    ' when not custom height, and the next branch catches custom-size ones; both
                    ' make the same call, so the split only decides which condition is checked
                    ' first.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsDoubleHung = True Or bIsSingleHung = True) And (sUnitModel <> "Old World Classic" And sUnitModel <> "Magnum" And sUnitModel <> "Majesta") And bIsCustomSizeUnit = True And SashSplit <> 0.5 Then
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsSashKit = True And sUnitModel <> "Old World Classic" And sUnitModel <> "Magnum" And sUnitModel <> "Majesta" And bIsCustomSizeUnit = False And SashSplit <> 0.5) Then
                    ' Uneven-split sash kits outside the three model strings take the DH formula
                    ' in both the standard and the custom-size arm.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsSashKit = True And sUnitModel <> "Old World Classic" And sUnitModel <> "Magnum" And sUnitModel <> "Majesta" And bIsCustomSizeUnit = True And SashSplit <> 0.5) Then
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (isSingleSliding = True Or isDoubleSliding = True Or isTripleSliding = True Or isQuadSliding = True) Then
                    ' Any sliding unit reaching this point takes the DH formula, since its
                    ' oversize flag was cleared at the start.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsDoubleSlider = True And bIsRemodSize = False) Then
                    ' Double sliders take the formula whether or not they are remod size, and
                    ' triple sliders in either arm; the separate arms differ only in their
                    ' conditions.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsDoubleSlider = True Or bIsTripleSlider = True) And bIsRemodSize Then
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf bIsTripleSlider = True Then
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsDoubleSingleHungStudio = True And (bIsDHStudioSameSizeAsDH = False Or (bIsDHStudioSameSizeAsDH = True And strSeries = "Classic Series"))) Then
                    ' Studios not sized like a DH, and same-size studios of the series excluded
                    ' earlier, take the DH formula with no multiplier.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsStudioOfDHSHBay = True And (bIsStandardSizeBay = False Or bIsCompleteUnit = False)) Then
                    ' Studio units of a DH/SH bay take the formula when the bay is non-standard or
                    ' not a complete unit.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (bIsDoubleSingleHungTransom = True And bIsRectangle = True) Then
                    ' Rectangular DH/SH transoms take the DH formula; shaped ones are priced by
                    ' the geometric charges later.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                ElseIf (sUnitModel = "Magnum" Or sUnitModel = "Majesta" Or sUnitModel = "Old World Classic") Then
                    ' Units of the three model strings take their own formula both when standard
                    ' size and when custom size; every series arm makes the same call, but only
                    ' the two series compared inside produce a price, so another series leaves
                    ' curBasePrice unchanged.
                    If (bIsCustomSizeUnit = False And (bIsDoubleHung Or bIsSingleHung)) Or (bIsSashKit And bIsCustomSizeUnit = False) Then
                        If strSeries = "Heritage Series" And bIsSashKit = False Then
                            curBasePrice = CSSharedFunctions.CustomValue("ReturnMagnumBasePriceByFormula", oCommon, oWindow)
                        ElseIf strSeries = "Heritage Series" And bIsSashKit = True Then
                            curBasePrice = CSSharedFunctions.CustomValue("ReturnMagnumBasePriceByFormula", oCommon, oWindow)
                        ElseIf strSeries = "Ultra Series" And bIsSashKit = False Then
                            curBasePrice = CSSharedFunctions.CustomValue("ReturnMagnumBasePriceByFormula", oCommon, oWindow)
                        ElseIf strSeries = "Ultra Series" And bIsSashKit = True Then
                            curBasePrice = CSSharedFunctions.CustomValue("ReturnMagnumBasePriceByFormula", oCommon, oWindow)
                        End If
                    ElseIf (bIsCustomSizeUnit = True And (bIsDoubleHung Or bIsSingleHung)) Or (bIsSashKit = True And bIsCustomSizeUnit = True) Then
                        Dim width As Single
                        Dim height As Single
                        width = oWindow.Width
                        height = oWindow.Height
                        If bIsSashKit = True Then
                            width = width + 2.125
                            height = height + 3.125
                        End If
                        If strSeries = "Heritage Series" Then
                            curBasePrice = CSSharedFunctions.CustomValue("ReturnMagnumBasePriceByFormula", oCommon, oWindow)
                        ElseIf strSeries = "Ultra Series" Then
                            curBasePrice = CSSharedFunctions.CustomValue("ReturnMagnumBasePriceByFormula", oCommon, oWindow)
                        End If
                    End If
                    ' magnum sashkit multiplier
                    If bIsSashKit = True And strSize <> "Oversized" And sUnitModel = "Magnum" Then
                        ' Sash kits of the first model string that are not Oversized take a
                        ' sash-kit multiplier, rounded with step 1 and direction Up; for example
                        ' 312.4 × 1.25 gives 390.5 before rounding.
                        Dim magnumSashKitFactor As Single
                        magnumSashKitFactor = DataAccess.LookupPricingAttr("Magnum Sash Kit Multiplier 2017", "0", sPricingLookup, "", iPriceBookID)
                        curBasePrice = curBasePrice * magnumSashKitFactor
                        curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
                    ElseIf (bIsMajestaDH = True And bIsOversizedMajestaDH = False) Then
                        ' Majesta DH units that are not their oversized variant take the model
                        ' multiplier keyed by the model string, then the same step-1 upward
                        ' rounding.
                        Dim iMagnumOrMajestaMultiplier As Single = 0.0
                        iMagnumOrMajestaMultiplier = DataAccess.LookupPricingAttr("Magnum OW Classic\Majesta Multiplier 2017", "0", sUnitModel, "", iPriceBookID)
                        curBasePrice = curBasePrice * iMagnumOrMajestaMultiplier
                        curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 1, CommonLibrary.GeneralMath.RoundDirection.Up)

                    ElseIf (sUnitModel = "Old World Classic" And bIsOversizedOWClassic = False) Then
                        ' Units of the third model string that are not oversized take the same
                        ' model multiplier keyed by their own model string.
                        Dim iMagnumOrMajestaMultiplier As Single
                        iMagnumOrMajestaMultiplier = DataAccess.LookupPricingAttr("Magnum OW Classic\Majesta Multiplier 2017", "0", sUnitModel, "", iPriceBookID)
                        curBasePrice = curBasePrice * iMagnumOrMajestaMultiplier
                        curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 1, CommonLibrary.GeneralMath.RoundDirection.Up)

                    End If
                End If

            End If

            ' Units that are not standard round tops get geometric and radius charges: a base
            ' charge, a per-foot rate times the box perimeter and a square-foot rate times the box
            ' area. Each charge is picked by its own ElseIf chain and then added only for the unit
            ' kinds listed in the addition steps further down.
            If bIsStandardRoundTop = False Then

                ' multiplier_sq_ft is set to the box area again here, while multiplier keeps its
                ' box perimeter start value.
                multiplier_sq_ft = box_size_sq_ft
                ' An empty frame material is keyed as Sash Set so the geometric base and per-foot
                ' lookups always get a second key.
                If sFrameMaterial = "" Then sFrameMaterial = "Sash Set"
                ' Special radius units outside the bIsMajestaDH, bIsOWClassic and bIsMagnumProduct
                ' flags take the radius base charge keyed by series ID and shape, from the TDL
                ' table when bGrillApp is set.
                If bIsSpecialRadius = True And bIsMajestaDH = False And bIsOWClassic = False And bIsMagnumProduct = False Then
                    If bGrillApp Then
                        curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("RadiusBaseChargeTDL 2017", "0", strSeriesID, oWindow.Shape, iPriceBookID)
                    Else
                        curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("RadiusBaseCharge 2017", "0", strSeriesID, oWindow.Shape, iPriceBookID)
                    End If
                ElseIf (bIsSpecialGeo = True And bIsSpecialGeoVent = False And bIsCasement = False And bIsAwning = False And bIsOWClassic = False And bIsMagnumProduct = False And bIsMajestaDH = False) Then
                    ' Special geometrics that are not vents, casements, awnings or the model flags
                    ' take the shape base charge keyed by sShape and frame material.
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShape, sFrameMaterial, iPriceBookID)
                ElseIf (bIsSlidingDoorTransom = True And isCsmtProfileDoorTransom = False) Then
                    ' Sliding door transoms that do not match the casement profile take the same
                    ' shape base charge, keyed by their transom shape.
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShape, sFrameMaterial, iPriceBookID) 'transom shape
                ElseIf (bIsSpecialGeoVent = True) Then
                    ' Geometric vents take the shape base charge, which is also saved in
                    ' curGeoVentBase so the oversize casement block can add it back after it
                    ' replaces the price.
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShape, sFrameMaterial, iPriceBookID)
                    curGeoVentBase = curRadiusStdWidthDeduct

                    ' Approved octagon vents add the octagon screen charge when the screen answer
                    ' is neither Prep, nor empty, nor anything containing No.
                    If bIsApprovedOctagonVent = True And sScreen <> "Prep" And Not sScreen.Contains("No") And (sScreen <> "") Then
                        curRadiusStdWidthDeduct = curRadiusStdWidthDeduct + DataAccess.LookupPricingAttr("Geo Venting Octagon Screen 2017", "0", sPricingLookup, "", iPriceBookID)
                    End If
                ElseIf ((bIsCasementAwningPicture = True Or bIsCasementAwningTransom = True Or bIsDoubleSingleHungTransom = True Or bIsSwingingDoorTransom = True) And strSize = "Oversized" And bIsRectangle = True) Then
                    ' Oversized rectangular picture, casement transom, DH transom and swinging
                    ' door transom units take the shape base charge; the inner test repeats the
                    ' outer one.
                    If strSize = "Oversized" And bIsRectangle = True Then
                        curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShape, sFrameMaterial, iPriceBookID) 'transom shape
                    End If
                ElseIf (bIsCasement = True Or bIsAwning = True) And (sJamb = "Stationary" Or sJamb = "S") And strSize = "Oversized" And bIsRectangle = True And bIsOversizedCsPricedAsPicture = False Then
                    ' Stationary casements and awnings (hinging Stationary or S) that are
                    ' oversized rectangles not priced as pictures take the shape base charge.
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShape, sFrameMaterial, iPriceBookID) 'oversized shape
                ElseIf (bIsDoubleSingleHungStudio = True Or bIsStudioOfDHSHBay = True) And strSize = "Oversized" And bIsRectangle = True Then 'DH & studio
                    ' Oversized rectangular studios and studio units of DH/SH bays take the shape
                    ' base charge as well.
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShape, sFrameMaterial, iPriceBookID) 'oversized shape
                ElseIf (bIsCasement = True Or bIsAwning = True) And (sJamb = "Stationary" Or sJamb = "S") And bIsSpecialGeoStat Then
                    ' Stationary casements and awnings that are special geometric stationary units
                    ' take the shape base charge.
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShape, sFrameMaterial, iPriceBookID) 'geo
                ElseIf bIsPictureOfCSBay = True And strSize = "Oversized" Then
                    ' An oversized picture unit of a casement bay takes the shape base charge as
                    ' the last arm.
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShape, sFrameMaterial, iPriceBookID) 'oversized shape
                End If

                ' curRadiusStdWidthDeduct is added, not subtracted, to the running price; a zero
                ' result from the chain leaves the price as it was.
                If curRadiusStdWidthDeduct <> 0 Then curBasePrice = curBasePrice + curRadiusStdWidthDeduct
                ' The per-foot rate chain mirrors the base-charge chain: radius units by series
                ' ID, with or without TDL; stationary geometrics by series ID and frame material;
                ' oversized picture, transom and casement units from the geometric rows.
                If bIsSpecialRadius = True And bGrillApp = False Then

                    curPFTotal = DataAccess.LookupPricingAttr("RadiusPF Non-Vinyl 2017", "0", strSeriesID, "", iPriceBookID)

                ElseIf (bIsSpecialRadius = True And bGrillApp = True) Then
                    curPFTotal = DataAccess.LookupPricingAttr("RadiusPF TDL 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf (bIsAwning = False And bIsCasement = False And bIsSpecialGeoStat = True) Then
                    ' Stationary special geometrics that are not awnings or casements take the
                    ' geometric per-foot rate keyed by series ID and frame material.
                    curPFTotal = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl 2017", "0", strSeriesID, sFrameMaterial, iPriceBookID)
                ElseIf bIsCasementAwningPicture = True Or bIsCasementAwningTransom = True Or bIsDoubleSingleHungTransom = True Or (bIsSlidingDoorTransom = True Or bIsSwingingDoorTransom = True) And isCsmtProfileDoorTransom = False Or bIsPictureOfCSBay = True Then
                    ' And binds tighter than Or in the condition above, so the casement-profile
                    ' exclusion applies only to the door transoms; picture, transom and bay
                    ' picture units take this rate whenever sized Oversized.
                    If strSize = "Oversized" Then
                        curPFTotal = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl 2017", "0", strSeriesID, sFrameMaterial, iPriceBookID) 'shape cats
                    End If
                ElseIf (bIsAwning = True Or bIsCasement = True) And (sJamb = "S") And strSize = "Oversized" And bIsOversizedCsPricedAsPicture = False Then
                    ' Oversized stationary casements and awnings with hinging S, and oversized
                    ' studios, take the casement per-foot row keyed by series ID alone.
                    curPFTotal = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Casement 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf (bIsDoubleSingleHungStudio = True Or bIsStudioOfDHSHBay = True) And strSize = "Oversized" Then
                    curPFTotal = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Casement 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf (bIsAwning = True Or bIsCasement = True) And bIsSpecialGeoStat Then
                    curPFTotal = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Casement 2017", "0", strSeriesID, "", iPriceBookID)
                End If
                ' A per-foot rate is multiplied by the box perimeter; for example 4.25 per foot
                ' over 16 feet gives 68. A zero rate skips the multiply and stays 0.
                If curPFTotal <> 0 Then curPFTotal = multiplier * curPFTotal

                ' The square-foot rate chain picks a row by unit kind and by glass type, INS when
                ' the unit has insulated glass and SGL otherwise; radius rows are keyed by pricing
                ' lookup and geometric rows by shape ID alone.
                If bIsSpecialRadius = True And bIsInsulatedGlassUnit = True And bGrillApp = False Then
                    curSFtotal = DataAccess.LookupPricingAttr("Radius SqrFt Non-Vinyl INS 2017", "0", sPricingLookup, "", iPriceBookID)
                ElseIf (bIsSpecialRadius = True And bIsInsulatedGlassUnit = True And bGrillApp = True) Then
                    curSFtotal = DataAccess.LookupPricingAttr("Radius SqrFt Ultra TDL INS 2017", "0", sPricingLookup, "", iPriceBookID)
                ElseIf (bIsSpecialRadius = True And bIsInsulatedGlassUnit = False) Then
                    curSFtotal = DataAccess.LookupPricingAttr("Radius SqrFt Non-Vinyl SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                ElseIf (bIsSpecialGeoStat = True And bIsInsulatedGlassUnit = True) Then
                    curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                ElseIf (bIsOversized = True And bIsInsulatedGlassUnit = True And bIsSwingingDoorTransom = True And isCsmtProfileDoorTransom = False And bIsRectangle = True) Then
                    curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                ElseIf (bIsSpecialGeoStat = True And bIsInsulatedGlassUnit = False) Then
                    curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                ElseIf (bIsOversized = True And bIsInsulatedGlassUnit = False And bIsSwingingDoorTransom = True And isCsmtProfileDoorTransom = False And bIsRectangle = True) Then
                    curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                ElseIf (bIsCasementAwningPicture = True Or bIsCasementAwningTransom = True Or bIsDoubleSingleHungTransom = True Or bIsDoubleSingleHungStudio = True Or bIsStudioOfDHSHBay = True Or bIsPictureOfCSBay = True) Then
                    If (bIsInsulatedGlassUnit = False And bIsRectangle = True And strSize = "Oversized") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                    ElseIf (bIsInsulatedGlassUnit = True And bIsRectangle = True And strSize = "Oversized") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                    End If
                ElseIf (bIsSlidingDoorTransom = True And isCsmtProfileDoorTransom = False And bIsInsulatedGlassUnit = False And bIsRectangle = True) Then
                    curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                ElseIf (bIsRectangle = True And strSize = "Oversized" And (sJamb = "Stationary" Or sJamb = "S") And bIsOversizedCsPricedAsPicture = False And (bIsCasement Or bIsAwning)) Then
                    If (bIsInsulatedGlassUnit = False And bIsRectangle = True And strSize = "Oversized") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                    ElseIf (bIsInsulatedGlassUnit = True And bIsRectangle = True And strSize = "Oversized") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                    End If
                ElseIf (bIsSlidingDoorTransom = True And isCsmtProfileDoorTransom = False And bIsInsulatedGlassUnit = True And bIsRectangle = True) Then
                    curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                ElseIf (bIsRectangle = True And strSize = "Oversized" And bIsOversizedCsPricedAsPicture = False And (sJamb = "Stationary" Or sJamb = "S") And bIsInsulatedGlassUnit = True And (bIsCasement Or bIsAwning)) Then
                    curSFtotal = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", iPriceBookID)
                End If

                ' The area charge is the rate times the box area; for example a rate of 12 over
                ' 9.5 square feet gives 114. A zero rate stays 0.
                If curSFtotal <> 0 Then
                    curSFtotal = multiplier_sq_ft * curSFtotal
                End If
                ' Stationary special geometrics are priced from scratch: the price becomes base
                ' charge plus perimeter charge, replacing what the product chains and the
                ' base-charge addition produced, and the area charge is added next.
                If bIsSpecialGeoStat = True Then
                    curBasePrice = curRadiusStdWidthDeduct + curPFTotal
                End If

                If bIsSpecialGeoStat = True Then
                    curBasePrice = curBasePrice + curSFtotal
                End If
                ' The next two chains add the perimeter charge and then the area charge only for
                ' oversized rectangles of the picture, transom and studio kinds, oversized
                ' stationary casements and awnings, rectangular sliding door transoms and
                ' oversized rectangular swinging door transoms; a charge looked up for other kinds
                ' is not added here.
                If (bIsCasementAwningPicture = True Or bIsCasementAwningTransom = True Or bIsDoubleSingleHungTransom = True Or bIsDoubleSingleHungStudio = True Or bIsStudioOfDHSHBay = True Or bIsPictureOfCSBay = True) Then
                    If bIsRectangle = True And strSize = "Oversized" Then
                        curBasePrice = curBasePrice + curPFTotal
                    End If
                ElseIf bIsRectangle = True And strSize = "Oversized" And bIsOversizedCsPricedAsPicture = False And sJamb = "Stationary" And (bIsCasement Or bIsAwning) Then
                    curBasePrice = curBasePrice + curPFTotal
                ElseIf (bIsSlidingDoorTransom = True And bIsRectangle = True And isCsmtProfileDoorTransom = False) Then
                    curBasePrice = curBasePrice + curPFTotal
                ElseIf (bIsOversized = True And bIsSwingingDoorTransom = True And isCsmtProfileDoorTransom = False And bIsRectangle = True And bIsSpecialGeoStat = False) Then
                    curBasePrice = curBasePrice + curPFTotal
                End If
                If (bIsCasementAwningPicture = True Or bIsCasementAwningTransom = True Or bIsDoubleSingleHungTransom = True Or bIsDoubleSingleHungStudio = True Or bIsStudioOfDHSHBay = True Or bIsPictureOfCSBay = True) Then
                    If (bIsRectangle = True And strSize = "Oversized") Then
                        curBasePrice = curBasePrice + curSFtotal
                    End If
                ElseIf bIsRectangle = True And strSize = "Oversized" And sJamb = "Stationary" And bIsOversizedCsPricedAsPicture = False And (bIsCasement Or bIsAwning) Then
                    curBasePrice = curBasePrice + curSFtotal
                ElseIf (bIsSlidingDoorTransom = True And isCsmtProfileDoorTransom = False And bIsRectangle = True) Then
                    curBasePrice = curBasePrice + curSFtotal
                ElseIf (bIsOversized = True And bIsSwingingDoorTransom = True And isCsmtProfileDoorTransom = False And bIsRectangle = True And bIsSpecialGeoStat = False) Then
                    curBasePrice = curBasePrice + curSFtotal
                End If
                ' Special radius units outside bIsOWClassic and bIsMagnumProduct add both the
                ' perimeter charge and, on the next check, the area charge.
                If bIsSpecialRadius = True And bIsOWClassic = False And bIsMagnumProduct = False And bIsMagnumProduct = False Then
                    curBasePrice = curBasePrice + curPFTotal
                End If
                If bIsSpecialRadius = True And bIsOWClassic = False And bIsMagnumProduct = False And bIsMagnumProduct = False Then
                    curBasePrice = curBasePrice + curSFtotal
                End If
                ' Where the standard-width deduction applies, a row keyed by pricing lookup is
                ' subtracted, except for the two shaped direct-set frame materials, loose frames
                ' and the two model flags; for example 850 less 60 gives 790.
                If bRadiusStdWidthDeduct = True Then
                    If (sFrameMaterial <> "OGEE Direct Set") And (sFrameMaterial <> "Beveled Direct Set") And (bIsLooseFrame = False) And bIsOWClassic = False And bIsMagnumProduct = False And bIsMagnumProduct = False Then
                        curOem = DataAccess.LookupPricingAttr("Radius Standard Width Deduct 2017", "0", sPricingLookup, "", iPriceBookID)
                        curBasePrice = curBasePrice - curOem
                    End If
                End If
                ' Direct-set frame materials of the series compared here take the radius
                ' direct-set multiplier for special radius units, then step-1 upward rounding.
                If strSeries = "Ultra Series" And (sFrameMaterial = "Direct Set" Or sFrameMaterial = "OGEE Direct Set" Or sFrameMaterial = "Beveled Direct Set") Then
                    If bIsSpecialRadius = True And bIsMagnumProduct = False And bIsMagnumProduct = False Then
                        Dim GenField = DataAccess.LookupPricingAttr("Ultra Radius Direct Set Multiplier 2017", "0", sFrameMaterial, "", iPriceBookID)
                        curBasePrice = curBasePrice * GenField
                        curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
                    End If
                End If
                ' Ellipse, gothic and oval special radius units in the two series compared here
                ' add an extruded form charge keyed by series ID; in the second series it is
                ' skipped for bIsMajestaDH and bIsMagnumProduct.
                If strSeries = "Classic Series" And bIsSpecialRadius = True Then
                    If (bIsEllipse = True Or bIsGothic = True Or bIsOval = True) Then
                        Dim rf = DataAccess.LookupPricingAttr("Radius Form Charge - Extruded 2017", "0", strSeriesID, "", iPriceBookID)
                        curBasePrice = curBasePrice + rf
                    End If
                ElseIf (strSeries = "Ultra Series" And bIsSpecialRadius = True And bIsMajestaDH = False And bIsMagnumProduct = False) Then
                    If (bIsEllipse = True Or bIsGothic = True Or bIsOval = True) Then
                        Dim ff = DataAccess.LookupPricingAttr("Radius Form Charge - Extruded 2017", "0", strSeriesID, "", iPriceBookID)
                        curBasePrice = curBasePrice + ff
                    End If
                End If
            End If
            ' Standard round tops replace the price with a table lookup chosen by unit kind, shape
            ' and series; a series other than the three compared leaves the price unchanged. Width
            ' and height go straight to the dimension tables, while swinging door transoms are
            ' keyed by the nominal size string.
            If (bIsStandardRoundTop = True) Then  'radius-standard round top
                ' Casement/awning transoms matching the push-out profile are excluded from all
                ' three transom shapes here, so they keep the price set earlier.
                If (bIsCasementAwningTransom = True And bIsQuarterRound = True And sUnitModel <> "Match Push Out Profile") Then
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageCSTransomQuarterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicCSTransomQuarterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraCSTransomQuaterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf (bIsCasementAwningTransom = True And bIsHalfRound = True And sUnitModel <> "Match Push Out Profile") Then
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageCSTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicCSTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraCSTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf (bIsCasementAwningTransom = True And bIsEllipse = True And sUnitModel <> "Match Push Out Profile") Then
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageCSTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicCSTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraCSTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf (bIsDoubleSingleHungTransom = True And bIsEllipse = True) Then
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageDHTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicDHTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraDHTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf (bIsDoubleSingleHungTransom = True And bIsHalfRound = True) Then
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageDHTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicDHTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraDHTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf (bIsDoubleSingleHungTransom = True And bIsQuarterRound = True) Then
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageDHTransomQuarterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicDHTransomQuarterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraDHTransomQuarterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf (bIsSlidingDoorTransom = True And bIsEllipse = True) Then
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageSLPatioTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicSLPatioTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraSLPatioTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf (bIsSlidingDoorTransom = True And bIsHalfRound = True) Then
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageSLPatioTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicSLPatioTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraSLPatioTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf bIsSwingingDoorTransom = True And bIsEllipse = True Then
                    If (strSeries = "Heritage Series") Then
                        ' Swinging door transoms read an attribute table keyed by strSize rather
                        ' than by width and height, one table per series.
                        curBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Elipse Wood 2017", "0", strSize, "", iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Elipse Clad 2017", "0", strSize, "", iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Elipse Ultra 2017", "0", strSize, "", iPriceBookID)
                    End If
                ElseIf (bIsSwingingDoorTransom = True And bIsHalfRound = True) Then
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Half Circle Wood 2017", "0", strSize, "", iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Half Circle Clad 2017", "0", strSize, "", iPriceBookID)
                    ElseIf strSeries = "Ultra Series" Then
                        curBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Half Circle Ultra 2017", "0", strSize, "", iPriceBookID)
                    End If
                ElseIf (bIsOval = True And sUnitModel <> "Match Push Out Profile") Then
                    ' Ovals and full circles in the third series split into a direct-set table and
                    ' a non-direct-set table by whether the frame material contains Direct Set.
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageFullOvalBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicFullOvalBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series" And sFrameMaterial.Contains("Direct Set") = False) Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraFullOvalBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraFullOvalBasePricesDirectSet 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                ElseIf (bIsFullCircleOval = True And sUnitModel <> "Match Push Out Profile") Then
                    If (strSeries = "Heritage Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageFullCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicFullCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series" And sFrameMaterial.Contains("Direct Set") = False) Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraFullCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraFullCircleBasePricesDirectSet 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                End If
                ' Direct sets of that series, full circles excepted, then take the radius
                ' direct-set multiplier and step-1 upward rounding.
                If ((sFrameMaterial = "Direct Set" Or sFrameMaterial = "OGEE Direct Set" Or sFrameMaterial = "Beveled Direct Set") And bIsFullCircleOval = False And strSeries = "Ultra Series") Then
                    Dim ultraFactor = DataAccess.LookupPricingAttr("Ultra Radius Direct Set Multiplier 2017", "0", sFrameMaterial, "", iPriceBookID)
                    curBasePrice = curBasePrice * ultraFactor
                    curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
                End If
            End If

            ' Non-oversized sliding doors read a width-by-height table per panel count and series;
            ' the last two series share one table. strStyle starts as the nominal size string and
            ' is the second key of the panel-only price lookup.
            If bIsSlidingDoor = True And bIsOversized = False Then
                Dim strStyle As String
                strStyle = strSize
                ' Two-wide doors subtract one panel-only price per panel when the panel style is
                ' not Full Lite; for example a table price of 2100 less 2 × 140 gives 1820.
                If (bIsTwoWide = True) Then
                    If strSeries = "Heritage Series" Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageGPDoubleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicGPDoubleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraGPDoubleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                    ' strStyle is remapped through the attribute helper with 197 and the nominal
                    ' size before the panel-only lookup, which is keyed by sash material and that
                    ' style.
                    If (sStyle.Contains("Custom") Or sStyle <> "Full Lite") Then
                        strStyle = CommonConstants.PK_LookupAttribute(oWindow, "197", strSize, "-", "-")
                        Dim panelonlyprice As Single = DataAccess.LookupPricingAttr("GA Panel Only Prices 2017", "0", sSashMaterial, strStyle, iPriceBookID)
                        curBasePrice = curBasePrice - (panelonlyprice * 2)
                    End If
                ElseIf (bIsOneWide = True) Then
                    ' One-wide doors subtract a single panel price; this branch does not remap
                    ' strStyle, so its panel lookup keys on the nominal size string copied at the
                    ' start of the block.
                    If strSeries = "Heritage Series" Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageGPSideliteBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicGPSideliteBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraGPSideliteBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                    If (sStyle.Contains("Custom") Or sStyle <> "Full Lite") Then
                        Dim panelonlyprice As Single = DataAccess.LookupPricingAttr("GA Panel Only Prices 2017", "0", sSashMaterial, strStyle, iPriceBookID)
                        curBasePrice = curBasePrice - panelonlyprice
                    End If
                ElseIf (bIsThreeWide = True And sJamb <> "AFA") Then
                    ' Three-wide doors other than the AFA hinging answer use the triple tables and
                    ' subtract three panel prices after remapping strStyle with 197.
                    If strSeries = "Heritage Series" Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageGPTripleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Classic Series") Then
                        curBasePrice = DataAccess.LookupPricingDim("ClassicGPTripleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraGPTripleBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                    If (sStyle.Contains("Custom") Or sStyle <> "Full Lite") Then
                        strStyle = CommonConstants.PK_LookupAttribute(oWindow, "197", strSize, "-", "-")
                        Dim panelonlyprice As Single = DataAccess.LookupPricingAttr("GA Panel Only Prices 2017", "0", sSashMaterial, strStyle, iPriceBookID)
                        curBasePrice = curBasePrice - (panelonlyprice * 3)

                    End If

                ElseIf bIsThreeWide = True And sJamb = "AFA" Then
                    ' Three-wide doors with the AFA hinging answer take their price from a
                    ' separate three-wide formula, with no panel deduction.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnGardenAire3WideBasePrice", oCommon, oWindow)
                ElseIf (bIsFourWide = True) Then
                    ' Four-wide doors have tables for two series only, so the remaining series
                    ' leaves the price unchanged; the panel style is remapped with 198 and four
                    ' panel prices are subtracted.
                    If strSeries = "Heritage Series" Then
                        curBasePrice = DataAccess.LookupPricingDim("HeritageGPQuadBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    ElseIf (strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection") Then
                        curBasePrice = DataAccess.LookupPricingDim("UltraGPQuadBasePrices 2017", "0", oWindow.Width, oWindow.Height, returnCode, iPriceBookID)
                    End If
                    If (sStyle.Contains("Custom") Or sStyle <> "Full Lite") Then
                        strStyle = CommonConstants.PK_LookupAttribute(oWindow, "198", strSize, "-", "-")
                        Dim panelonlyprice As Single = DataAccess.LookupPricingAttr("GA Panel Only Prices 2017", "0", sSashMaterial, strStyle, iPriceBookID)
                        curBasePrice = curBasePrice - (panelonlyprice * 4)
                    End If
                End If

                Dim strLookupValue As String
                Dim strFactor As String
                Dim fFactor As Single
                Dim strSeriesName As String = strSeries
                strLookupValue = "-"
                strFactor = "-"
                ' Or and And group as thick panel Or (loose frame And thick frame), and the series
                ' exclusion applies to both. The factor keyed by series name and 2.25 is applied
                ' only when strictly between 0 and 999; 1500 × 1.08 gives 1620 before step-1
                ' upward rounding.
                If (sPanelThickness = "2 1/4""" Or bIsLooseFrame = True And sConstructionType = "2 1/4""") And strSeries <> "VistaLuxe Collection" Then 'Factors are not applied for VistaLuxe
                    strFactor = "2.25"
                    fFactor = curWindow.LookupPricingAttr(strSeriesName, "1682", strFactor, strLookupValue, iPriceBookID)
                    If (fFactor > 0) And (fFactor < 999) Then
                        curBasePrice = curBasePrice * fFactor
                        curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
                    End If
                End If
            End If

            ' Standard-size swinging door transoms that are neither round top nor special radius
            ' read an attribute table keyed by strSize; casement-profile transoms take the
            ' casement formula instead.
            If bIsSwingingDoorTransom = True And bIsStandardRoundTop = False And bIsSpecialRadius = False And strSize <> "Oversized" Then
                If (isCsmtProfileDoorTransom = False) Then
                    ' Two-sash-in-one-frame transoms use the two-sash tables unless flagged as the
                    ' 3/4 kind; the remaining units use the plain tables unless flagged as the
                    ' 2/3/4 kind, and a unit that meets neither keeps its price.
                    If sNumSashTransomFrame = "2 Sash in 1 Frame" And bIsDoorTransom34Sash1Frame = False Then
                        If (strSeries = "Heritage Series") Then
                            curBasePrice = DataAccess.LookupPricingAttr("XD Transom Base Price 2Sash1Frame - Wood 2017", "0", strSize, "", iPriceBookID)
                        ElseIf (strSeries = "Ultra Series") Then
                            curBasePrice = DataAccess.LookupPricingAttr("XD Transom  Base Prices 2Sash1Frame - Ultra 2017", "0", strSize, "", iPriceBookID)
                        ElseIf (strSeries = "Classic Series") Then
                            curBasePrice = DataAccess.LookupPricingAttr("XD Transom Base Price 2Sash1Frame - Clad 2017", "0", strSize, "", iPriceBookID)
                        End If
                    ElseIf bIsDoorTransom234Sash1Frame = False Then
                        If (strSeries = "Heritage Series") Then
                            curBasePrice = DataAccess.LookupPricingAttr("XD Tramsom Base Price - Wood 2017", "0", strSize, "", iPriceBookID)
                        ElseIf (strSeries = "Ultra Series") Then
                            curBasePrice = DataAccess.LookupPricingAttr("XD Transom Base Prices - Ultra 2017", "0", strSize, "", iPriceBookID)
                        ElseIf (strSeries = "Classic Series") Then
                            curBasePrice = DataAccess.LookupPricingAttr("XD Transom Base Price -Clad 2017", "0", strSize, "", iPriceBookID)
                        End If
                    End If
                ElseIf (isCsmtProfileDoorTransom = True) Then
                    ' Casement-profile door transoms take the casement formula, replacing any
                    ' earlier price.
                    curBasePrice = CSSharedFunctions.CustomValue("ReturnCasementBasePriceByFormula", oCommon, oWindow)
                End If
            End If

            ' Oversized multi-sash door transoms, swinging or sliding, replace the price with the
            ' oversized multi-wide transom formula.
            If bIsDoorTransom234Sash1Frame = True And strSize = "Oversized" And (bIsSwingingDoorTransom = "True" Or bIsSlidingDoorTransom = True) Then
                curBasePrice = CSSharedFunctions.CustomValue("ReturnOversizedMultiWideTransomPrice", oCommon, oWindow)
            End If

            ' Oversized units whose model string contains either of the two names tested, or that
            ' are bIsOWClassic, are priced from charges: a base charge, a per-foot rate times a
            ' perimeter and a square-foot rate times an area, with model multipliers at the end.
            If (sUnitModel.Contains("Magnum") Or sUnitModel.Contains("Majesta") Or bIsOWClassic = True) And strSize = "Oversized" Then
                ' The perimeter multiplier is re-picked: box perimeter for oversized DH/SH of
                ' these models and for match-profile studios, transoms and radius units, the
                ' sash-kit box perimeter for oversized sash kits of bIsMagnumProduct; otherwise it
                ' keeps its earlier value.
                If (bIsMagnumProduct Or bIsMajestaDH Or bIsOWClassic) And (bIsDoubleHung Or bIsSingleHung) And bIsOversized Then
                    multiplier = box_size_per_ft
                ElseIf (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And (bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTransom Or bIsSpecialRadius) Then
                    multiplier = box_size_per_ft
                ElseIf bIsSashKit And bIsMagnumProduct And strSize = "Oversized" Then
                    multiplier = mdh_sashkit_boxsize_perft
                End If

                ' The area multiplier follows the same rules, using boxSizeSqFt or the sash-kit
                ' box area.
                If (bIsMagnumProduct Or bIsMajestaDH Or bIsOWClassic) And (bIsDoubleHung Or bIsSingleHung) And bIsOversized Then
                    multiplier_sq_ft = boxSizeSqFt
                ElseIf (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And (bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTransom Or bIsSpecialRadius) Then
                    multiplier_sq_ft = boxSizeSqFt
                ElseIf bIsSashKit And bIsMagnumProduct And strSize = "Oversized" Then
                    multiplier_sq_ft = mdh_sashkit_boxsize_sqft
                End If

                ' Every arm of this base charge chain and of the per-foot chain below reads the
                ' same row keyed by series ID; the arms differ only in which units qualify.
                If sUnitModel = "Magnum" And strSize = "Oversized" And bIsDoubleHung Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf sUnitModel = "Majesta" And strSize = "Oversized" And bIsDoubleHung Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf sUnitModel = "Magnum" And strSize = "Oversized" And bIsSingleHung Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf sUnitModel = "Majesta" And strSize = "Oversized" And bIsSingleHung Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf bIsOversizedOWClassic = True Or bIsOversizedMajestaDH = True Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf sUnitModel = "Magnum" And strSize = "Oversized" And bIsSashKit Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", strSeriesID, "", iPriceBookID)
                End If

                If sUnitModel = "Magnum" And strSize = "Oversized" And bIsDoubleHung Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf sUnitModel = "Majesta" And strSize = "Oversized" And bIsDoubleHung Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf sUnitModel = "Magnum" And strSize = "Oversized" And bIsSingleHung Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf sUnitModel = "Majesta" And strSize = "Oversized" And bIsSingleHung Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf bIsOversizedOWClassic = True Or bIsOversizedMajestaDH = True Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf sUnitModel = "Magnum" And strSize = "Oversized" And bIsSashKit Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", strSeriesID, "", iPriceBookID)
                End If

                ' Area rates come from the INS row when the glass is insulated or the sash is
                ' loose, and from the SGL row otherwise.
                If (bIsInsulatedGlassUnit = True Or bIsLooseSash = True) Then
                    If sUnitModel = "Magnum" And strSize = "Oversized" And bIsDoubleHung Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf sUnitModel = "Majesta" And strSize = "Oversized" And bIsDoubleHung Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf sUnitModel = "Magnum" And strSize = "Oversized" And bIsSingleHung Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf sUnitModel = "Majesta" And strSize = "Oversized" And bIsSingleHung Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf bIsOversizedOWClassic = True Or bIsOversizedMajestaDH = True Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf sUnitModel = "Magnum" And strSize = "Oversized" And bIsSashKit Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sPricingLookup, "", iPriceBookID)
                    End If
                ElseIf (bIsInsulatedGlassUnit = False) Then
                    If sUnitModel = "Magnum" And strSize = "Oversized" And bIsDoubleHung Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf sUnitModel = "Majesta" And strSize = "Oversized" And bIsDoubleHung Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf sUnitModel = "Magnum" And strSize = "Oversized" And bIsSingleHung Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf sUnitModel = "Majesta" And strSize = "Oversized" And bIsSingleHung Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf bIsOversizedOWClassic = True Or bIsOversizedMajestaDH = True Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf sUnitModel = "Magnum" And strSize = "Oversized" And bIsSashKit Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                    End If
                End If

                'Studio DH Base Charge
                If bIsRectangle = True And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                    ' Match-profile studios take studio charges, overwriting base and per-foot
                    ' values set above in this block; the base charge reads the rectangle row in
                    ' every arm, while geometric studios read a geometric per-foot row.
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum Studio Base Charge Rect 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf bIsRectangle = True And bIsDoubleSingleHungStudio = True And bNeedStdRadiusAdd = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum Studio Base Charge Rect 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf isGeometric = True And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum Studio Base Charge Rect 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf bNeedStdRadiusAdd And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum Studio Base Charge Rect 2017", "0", strSeriesID, "", iPriceBookID)
                End If

                'Studio DH PF Charge
                If bIsRectangle = True And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                    ' The per-foot rate for studios is keyed by series ID and is multiplied by the
                    ' chosen perimeter below.
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum Studio PF Charge Rect 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf bIsRectangle = True And bIsDoubleSingleHungStudio = True And bNeedStdRadiusAdd = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum Studio PF Charge Geo 17", "0", strSeriesID, "", iPriceBookID)
                ElseIf isGeometric = True And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum Studio PF Charge Geo 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf bNeedStdRadiusAdd And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum Studio PF Charge Rect 2017", "0", strSeriesID, "", iPriceBookID)
                End If
                ' A studio per-foot rate is scaled by the perimeter multiplier; for example 3 per
                ' foot over 18 feet gives 54.
                If curPFTotal <> 0 Then
                    curPFTotal = curPFTotal * multiplier
                End If

                'Studio DH SF Charge
                If (bIsInsulatedGlassUnit = True) Then
                    ' Studio area rates come from the shared studio-transom square-foot rows, INS
                    ' or SGL by glass type, keyed by pricing lookup and scaled by the area
                    ' multiplier afterward.
                    If bIsRectangle = True And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft INS 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf bIsRectangle = True And bIsDoubleSingleHungStudio = True And bNeedStdRadiusAdd = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft INS 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf isGeometric = True And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft INS 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf bNeedStdRadiusAdd = True And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft INS 2017", "0", sPricingLookup, "", iPriceBookID)
                    End If
                ElseIf (bIsInsulatedGlassUnit = False) Then
                    If bIsRectangle = True And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf bIsRectangle = True And bIsDoubleSingleHungStudio = True And bNeedStdRadiusAdd = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf isGeometric = True And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                    ElseIf bNeedStdRadiusAdd = True And bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                    End If
                End If
                ' A nonzero area rate is scaled by the area multiplier; 10 over 8 square feet
                ' gives 80.
                If curSFtotal <> 0 Then
                    curSFtotal = curSFtotal * multiplier_sq_ft
                End If

                ' Match-profile special radius ellipses, ovals and gothics start from a form
                ' charge keyed by pricing lookup, which replaces the price.
                If bIsSpecialRadius = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") Then
                    If bIsEllipse = True Or bIsOval = True Or bIsGothic = True Then
                        curGenField = DataAccess.LookupPricingAttr("Radius Magnum Form Charge 2017", "0", sPricingLookup, "", iPriceBookID)
                        curBasePrice = curGenField
                    End If
                End If

                'Radius-standard round top
                If (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bGrillApp = True And bIsSpecialRadius = True Then
                    ' The radius base charge for match-profile special radius units is then added,
                    ' from the TDL row when bGrillApp is set.
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Radius Base Charge - Magnum TDL 2017", "0", strSeriesID, "", iPriceBookID)
                    curBasePrice = curBasePrice + curRadiusStdWidthDeduct
                ElseIf (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bGrillApp = False And bIsSpecialRadius = True Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Radius Base Charge - Magnum 2017", "0", strSeriesID, "", iPriceBookID)
                    curBasePrice = curBasePrice + curRadiusStdWidthDeduct
                End If

                'Radius PF
                If (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bGrillApp = False And bIsSpecialRadius = True Then
                    ' Radius per-foot and square-foot charges for these units are looked up and
                    ' scaled in place, TDL or not, INS or SGL.
                    curPFTotal = DataAccess.LookupPricingAttr("RadiusPF Magnum 2017", "0", strSeriesID, "", iPriceBookID)
                    curPFTotal = curPFTotal * multiplier
                ElseIf (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bGrillApp = True And bIsSpecialRadius = True Then
                    curPFTotal = DataAccess.LookupPricingAttr("RadiusPF Magnum TDL 2017", "0", strSeriesID, "", iPriceBookID)
                    curPFTotal = curPFTotal * multiplier
                End If

                'Radius SF
                If (bIsInsulatedGlassUnit = True) Then
                    If (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bGrillApp = False And bIsSpecialRadius = True Then
                        curSFtotal = DataAccess.LookupPricingAttr("Radius SqrFt Magnum INS 2017", "0", sPricingLookup, "", iPriceBookID)
                        curSFtotal = curSFtotal * multiplier_sq_ft
                    ElseIf (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bGrillApp = True And bIsSpecialRadius = True Then
                        curSFtotal = DataAccess.LookupPricingAttr("Radius SqrFt Magnum INS -TDL 2017", "0", sPricingLookup, "", iPriceBookID)
                        curSFtotal = curSFtotal * multiplier_sq_ft
                    End If
                ElseIf (bIsInsulatedGlassUnit = False) Then
                    If (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bIsSpecialRadius = True Then
                        curSFtotal = DataAccess.LookupPricingAttr("Radius SqrFt Magnum SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                        curSFtotal = curSFtotal * multiplier_sq_ft
                    End If
                End If

                'Transom
                If bIsDoubleSingleHungTransom = True And bIsRectangle And (sUnitModel = "Match Majesta Profile" Or sUnitModel = "Match Magnum Profile") Then
                    ' Match-profile DH/SH transoms take transom charges, the rectangle rows for
                    ' rectangles and the geometric rows for special shapes.
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum Transom Base Charge Rect 2017", "0", strSeriesID, "", iPriceBookID)
                ElseIf bIsDoubleSingleHungTransom = True And isGeometric = True And (sUnitModel = "Match Majesta Profile" Or sUnitModel = "Match Magnum Profile") Then
                    curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("Magnum Transom Base Charge Geo 2017", "0", strSeriesID, "", iPriceBookID)
                End If

                ' The transom per-foot rate is multiplied by the perimeter as soon as it is read.
                If bIsDoubleSingleHungTransom = True And bIsRectangle And (sUnitModel = "Match Majesta Profile" Or sUnitModel = "Match Magnum Profile") Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum Transom PF Charge Rect 2017", "0", strSeriesID, "", iPriceBookID)
                    curPFTotal = curPFTotal * multiplier
                ElseIf bIsDoubleSingleHungTransom = True And isGeometric = True And (sUnitModel = "Match Majesta Profile" Or sUnitModel = "Match Magnum Profile") Then
                    curPFTotal = DataAccess.LookupPricingAttr("Magnum Transom PF Charge Geo 2017", "0", strSeriesID, "", iPriceBookID)
                    curPFTotal = curPFTotal * multiplier
                End If

                ' Transom area rates use the studio-transom rows and skip special radius units,
                ' which keep the radius area charge from above.
                If (bIsInsulatedGlassUnit = True) Then
                    If (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bIsDoubleSingleHungTransom = True And bIsSpecialRadius = False Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft INS 2017", "0", sPricingLookup, "", iPriceBookID)
                        curSFtotal = curSFtotal * multiplier_sq_ft
                    End If
                ElseIf (bIsInsulatedGlassUnit = False) Then
                    If (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bIsDoubleSingleHungTransom = True And bIsSpecialRadius = False Then
                        curSFtotal = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                        curSFtotal = curSFtotal * multiplier_sq_ft
                    End If
                End If

                ' The price is now rebuilt as base charge plus per-foot charge for the listed unit
                ' kinds; this assignment replaces curBasePrice, so values set earlier in the block
                ' survive only for units that match none of these arms.
                If (sUnitModel = "Magnum" Or sUnitModel = "Majesta") And strSize = "Oversized" And bIsDoubleHung Then
                    curBasePrice = curRadiusStdWidthDeduct + curPFTotal
                ElseIf (sUnitModel = "Magnum" Or sUnitModel = "Majesta") And strSize = "Oversized" And bIsSingleHung Then
                    curBasePrice = curRadiusStdWidthDeduct + curPFTotal
                ElseIf sUnitModel = "Match Magnum Profile" And bIsDoubleSingleHungStudio = True Then
                    curBasePrice = curRadiusStdWidthDeduct + curPFTotal
                ElseIf sUnitModel = "Match Magnum Profile" And bIsDoubleSingleHungTransom = True Then
                    curBasePrice = curRadiusStdWidthDeduct + curPFTotal
                ElseIf (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bIsSpecialRadius = True Then
                    curBasePrice = curRadiusStdWidthDeduct + curPFTotal
                ElseIf bIsOWClassic = True Or bIsOversizedMajestaDH = True Then
                    curBasePrice = curRadiusStdWidthDeduct + curPFTotal
                ElseIf (sUnitModel = "Magnum" And strSize = "Oversized" And bIsSashKit = True) Then
                    curBasePrice = curRadiusStdWidthDeduct + curPFTotal
                ElseIf sUnitModel = "Match Majesta Profile" And (bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTransom) Then
                    curBasePrice = curRadiusStdWidthDeduct + curPFTotal
                End If

                ' The area charge is added for the same unit kinds unless the glass answer
                ' contains Open.
                If Not sglass.Contains("Open") Then
                    If (sUnitModel = "Magnum" Or sUnitModel = "Majesta") And strSize = "Oversized" And bIsDoubleHung Then
                        curBasePrice = curBasePrice + curSFtotal
                    ElseIf (sUnitModel = "Magnum" Or sUnitModel = "Majesta") And strSize = "Oversized" And bIsSingleHung Then
                        curBasePrice = curBasePrice + curSFtotal
                    ElseIf sUnitModel = "Match Magnum Profile" And bIsDoubleSingleHungStudio = True Then
                        curBasePrice = curBasePrice + curSFtotal
                    ElseIf sUnitModel = "Match Magnum Profile" And bIsDoubleSingleHungTransom = True Then
                        curBasePrice = curBasePrice + curSFtotal
                    ElseIf (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile") And bIsSpecialRadius = True Then
                        curBasePrice = curBasePrice + curSFtotal
                    ElseIf bIsOWClassic = True Or bIsOversizedMajestaDH = True Then
                        curBasePrice = curBasePrice + curSFtotal
                    ElseIf (sUnitModel = "Magnum" And strSize = "Oversized" And bIsSashKit = True) Then
                        curBasePrice = curBasePrice + curSFtotal
                    ElseIf sUnitModel = "Match Majesta Profile" And (bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTransom) Then
                        curBasePrice = curBasePrice + curSFtotal
                    End If
                End If
                ' And binds tighter than Or, so this reads: oversized OW classic, or oversized
                ' Majesta DH, or (Majesta DH And oversized), or (studio And model containing that
                ' name); the multiplier is keyed by the model string.
                If bIsOversizedOWClassic = True Or bIsOversizedMajestaDH = True Or bIsMajestaDH = "True" And bIsOversized = "True" Or bIsDoubleSingleHungStudio = True And sUnitModel.Contains("Majesta") Then
                    Dim owcmwfactor As Single = 0
                    owcmwfactor = DataAccess.LookupPricingAttr("Magnum OW Classic\Majesta Multiplier 2017", "0", sUnitModel, "", iPriceBookID)
                    curBasePrice = curBasePrice * owcmwfactor
                End If

                ' Units of the Majesta match-profile model take a further base price multiplier,
                ' unless they are studios that need the standard radius add.
                If sUnitModel = "Match Majesta Profile" And Not (bNeedStdRadiusAdd = True And bIsDoubleSingleHungStudio = True And sUnitModel.Contains("Majesta")) Then
                    Dim mstrrrfactor As Single = DataAccess.LookupPricingAttr("Majesta Studio-Transom-Radius Base Price Mult 2017", "0", sPricingLookup, "", iPriceBookID)
                    curBasePrice = curBasePrice * mstrrrfactor
                End If

                ' Oversized sash kits of the first model string take the oversized sash-kit
                ' multiplier keyed by pricing lookup.
                If sUnitModel = "Magnum" And bIsSashKit And bIsOversized Then
                    Dim magnumoversizedsashkitFactor As Single = DataAccess.LookupPricingAttr("DH Oversized Sash Kit Multiplier - Magnum 2017", "0", sPricingLookup, "", iPriceBookID)
                    curBasePrice = curBasePrice * magnumoversizedsashkitFactor
                End If

                'single glazed deducting from magnum and majesta base price
                If bIsDoubleHung = True Or bIsSingleHung = True Then
                    ' Single-glazed DH/SH units of these models that are not loose sash subtract a
                    ' deduction from a named formula; for example 900 less 45 gives 855.
                    If sUnitModel = "Magnum" And sglass = "Single Glazed" And (bIsLooseSash = False) Then
                        Dim iSingleGlazedDeduct As Single
                        iSingleGlazedDeduct = CSSharedFunctions.CustomValue("ReturnMagnumBasePriceSingleDeduct", oCommon, oWindow)
                        curBasePrice = curBasePrice - iSingleGlazedDeduct
                    ElseIf (sUnitModel = "Majesta" Or sUnitModel = "Old World Classic") And sglass = "Single Glazed" And (bIsLooseSash = False) Then
                        Dim iSingleGlazedDeductMajesta As Single
                        iSingleGlazedDeductMajesta = CSSharedFunctions.CustomValue("ReturnMagnumBasePriceSingleDeduct", oCommon, oWindow)
                        curBasePrice = curBasePrice - iSingleGlazedDeductMajesta
                    End If
                End If
            End If

            ' Tilt-turn units outside Ultra Series add three charges. First a base charge,
            ' then a per-foot charge keyed by hinging over the rough-opening perimeter on four
            ' sides, then a square-foot charge on the rough opening. The totals are cleared first
            ' so no earlier value carries in.
            If (bIsTiltTurn = True And strSeries <> "Ultra Series") Then
                curPFTotal = 0
                curSFtotal = 0
                curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("TiltTurn Base Charge 2017", "0", sPricingLookup, "", iPriceBookID)
                curBasePrice = curBasePrice + curRadiusStdWidthDeduct

                ' These assignments leave multiplier and multiplier_sq_ft holding the
                ' rough-opening values after this block.
                multiplier = CSSharedFunctions.CustomValue("CalculateRoughOpeningPerFt4Sides", oCommon, oWindow)

                curPFTotal = DataAccess.LookupPricingAttr("TiltTurn PF Charge 2017", "0", sJamb, "", iPriceBookID)
                curPFTotal = curPFTotal * multiplier
                curBasePrice = curBasePrice + curPFTotal

                multiplier_sq_ft = CSSharedFunctions.CustomValue("CalculateRoughOpeningSQFT", oCommon, oWindow)
                If bIsInsulatedGlassUnit = True Then
                    curSFtotal = DataAccess.LookupPricingAttr("TiltTurn SF Charge INS 2017", "0", sPricingLookup, "", iPriceBookID)
                Else
                    curSFtotal = DataAccess.LookupPricingAttr("TiltTurn SF Charge SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                End If
                curSFtotal = curSFtotal * multiplier_sq_ft
                curBasePrice = curBasePrice + curSFtotal
                If sFrameType = "Finished Frame" Then
                    'Adding Subsill price for the finished frame type
                    Dim subsill_width_perft As Single
                    Dim subsill_price As Single
                    ' The subsill charge is a rate keyed by frame type times the box width in
                    ' feet; for example 5.5 per foot over 3 feet adds 16.5.
                    subsill_width_perft = CSSharedFunctions.CustomValue("CalculateBoxSizeWidthPerFt", oCommon, oWindow)
                    subsill_price = DataAccess.LookupPricingAttr("TiltTurn FinishedFrame Subsill 2017", "0", sFrameType, "", iPriceBookID)
                    subsill_price = subsill_price * subsill_width_perft
                    curBasePrice = subsill_price + curBasePrice
                End If
            End If

            ' And binds tighter than Or, so this reads: oversized, And (not bIsMagnumProduct, or a
            ' Magnum sash kit, or a match-profile studio), And not bIsMajestaDH, not bIsOWClassic
            ' and not special radius.
            If bIsOversized And (bIsMagnumProduct = False Or bIsMagnumProduct = True And bIsSashKit = True Or bIsDoubleSingleHungStudio = True And (sUnitModel = "Match Magnum Profile" Or sUnitModel = "Match Majesta Profile")) And bIsMajestaDH = False And bIsOWClassic = False And bIsSpecialRadius = False Then

                ' These local flags sort a qualifying unit into one of the charge families below;
                ' only the first family in the chain that is set prices the unit.
                Dim bIsCasementAwningSet As Boolean = False
                Dim bIsDHSHSliderSet As Boolean = False
                Dim bIsSashKitDH As Boolean = False
                Dim bIsSashKitMagnum As Boolean = False
                Dim bIsTripleSliderSet As Boolean = False
                Dim bIsSlidingDoorSet As Boolean = False
                Dim bIsXLCasement As Boolean = False
                Dim frenchPerFt As Single = 0.0
                Dim frenchSqFt As Single = 0.0

                ' Each line of this Or list is one alternative with its And terms grouped: plain
                ' casements and awnings not priced as pictures, French casements not priced as
                ' casements, inswing units, sliders, DH/SH, bows, sliding doors, non-standard
                ' oversized bays and sash kits that are complete units or loose sash.
                If (bIsCasement = True Or bIsAwning = True) And bIsOversizedCsPricedAsPicture = False Or
                    bIsFrenchCasement = True And bIsFrenchCSpricedAsCS = False Or
                    bIsInswingCasement = True Or
                    bIsInswingFrenchCasement = True Or
                    bIsDoubleSlider = True Or
                    bIsDoubleHung = True Or
                    bIsSingleHung = True Or
                    bIsTripleSlider = True Or
                    bIsCasementBow = True Or
                    bIsSlidingDoor = True Or
                    bIsCasementBay = True And bIsPictureOfCSBay = False And bIsStandardSizeBay = False And bIsOversized = "True" Or
                    bIsCasementBow = True And bIsStandardSizeBay = False And bIsOversized = "True" Or
                    (bIsDoubleHungBay = True Or bIsSingleHungBay = True) And bIsStandardSizeBay = False And bIsOversized = "True" Or
                    bIsSashKit = True And (bIsCompleteUnit = True Or bIsLooseSash = True) Then
                    ' The multipliers are reset to the box perimeter and area, replacing any
                    ' rough-opening or sash-kit value left by earlier blocks.
                    multiplier = box_size_per_ft
                    multiplier_sq_ft = box_size_sq_ft

                    ' French casements are measured as two half-width sashes: 60 wide by 48 high
                    ' gives (30 + 48) × 2 / 12 = 13 feet and 30 × 48 / 144 = 10 square feet per
                    ' sash, so the multipliers become 26 and 20.
                    If bIsFrenchCasement Then
                        frenchPerFt = (oWindow.Width / 2 + oWindow.Height) * 2 / 12
                        frenchSqFt = oWindow.Width / 2 * oWindow.Height / 144
                        multiplier_sq_ft = frenchSqFt * 2
                        multiplier = frenchPerFt * 2
                    End If

                    ' Every arm sets the casement/awning family; casements and awnings qualify
                    ' when not stationary geometric (special radius was excluded by the block),
                    ' and French, bow and bay units qualify outright.
                    If bIsAwning = True And bIsSpecialRadius = False And bIsSpecialGeoStat = False Then
                        bIsCasementAwningSet = True
                    ElseIf bIsCasement = True And bIsSpecialRadius = False And bIsSpecialGeoStat = False Then
                        bIsCasementAwningSet = True
                    ElseIf bIsFrenchCasement = True And bIsFrenchCSpricedAsCS = True Then
                        bIsCasementAwningSet = True
                    ElseIf bIsFrenchCasement = True And bIsFrenchCSpricedAsCS = False Then
                        bIsCasementAwningSet = True
                    ElseIf bIsCasementBow = True Or bIsCasementBay = True Then
                        bIsCasementAwningSet = True
                    End If

                    ' XL casement products are marked so they skip the casement/awning charges and
                    ' are priced by the polynomial further down.
                    If sUnitModel.Contains("XL") And bIsCasementProduct Then
                        bIsXLCasement = True
                    End If

                    ' DH, SH and DH/SH bays with an even split and double sliders form the
                    ' DH/SH/slider family; loose-sash DH/SH units go to the sash-kit family
                    ' instead.
                    If bIsDoubleHung = True And SashSplit = 0.5 And bIsLooseSash = False Then
                        bIsDHSHSliderSet = True
                    ElseIf bIsSingleHung = True And SashSplit = 0.5 And bIsLooseSash = False Then
                        bIsDHSHSliderSet = True
                    ElseIf bIsDoubleSlider = True Then
                        bIsDHSHSliderSet = True
                    ElseIf (bIsDoubleHungBay = True Or bIsSingleHungBay = True) And SashSplit = 0.5 Then
                        bIsDHSHSliderSet = True
                    End If

                    ' The XL model string checked here is removed from the DH/SH/slider family and
                    ' is priced by the DH formula after this block.
                    If (bIsDoubleHung = True Or bIsSingleHung = True) And sUnitModel = "XL Sterling" And bIsLooseSash = False Then
                        bIsDHSHSliderSet = False
                    End If

                    ' Sash kits are split by model string into the DH sash-kit family and the
                    ' Magnum sash-kit family; a sash kit of any other model sets neither flag.
                    If bIsSashKit = True And sUnitModel = "Traditional" Then
                        bIsSashKitDH = True
                    ElseIf bIsSashKit = True And sUnitModel = "Sterling" Then
                        bIsSashKitDH = True
                    ElseIf bIsSashKit = True And sUnitModel = "Royal" Then
                        bIsSashKitDH = True
                    ElseIf bIsSashKit = True And sUnitModel = "EP Sterling" Then
                        bIsSashKitDH = True
                    ElseIf bIsSashKit = True And sUnitModel = "Magnum" Then
                        bIsSashKitMagnum = True
                    End If

                    If bIsTripleSlider = True Then
                        bIsTripleSliderSet = True
                    End If
                    If bIsSlidingDoor = True Then
                        bIsSlidingDoorSet = True
                    End If

                    ' Casement/awning family: base charge by series ID, plus perimeter rate times
                    ' multiplier, plus area rate times multiplier_sq_ft; for example 150 + 26 × 5
                    ' + 20 × 14 gives 560.
                    If bIsCasementAwningSet And Not bIsXLCasement Then
                        curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("CS-AW Oversized Base Charge 2017", "0", strSeriesID, "", iPriceBookID)
                        ' A French casement doubles the base charge for its two sashes before it
                        ' is used as the starting price.
                        If bIsFrenchCasement Then
                            curRadiusStdWidthDeduct = curRadiusStdWidthDeduct * 2
                        End If
                        curBasePrice = curRadiusStdWidthDeduct
                        ' Geometric vents add back the vent base charge saved in the geometric
                        ' block, since the price was replaced on the line above.
                        If bIsSpecialGeoVent Then
                            curBasePrice = curBasePrice + curGeoVentBase
                        End If
                        curPFTotal = DataAccess.LookupPricingAttr("CS-AW Oversized PF 2017", "0", strSeriesID, "", iPriceBookID)
                        If curPFTotal <> 0 Then
                            curPFTotal = curPFTotal * multiplier
                            curBasePrice = curBasePrice + curPFTotal
                        End If
                        If bIsInsulatedGlassUnit Then
                            curSFtotal = DataAccess.LookupPricingAttr("Rect-Geo Square Foot INS Non-Vinyl 2017", "0", sPricingLookup, "", iPriceBookID)
                        Else
                            curSFtotal = DataAccess.LookupPricingAttr("Rect-Geo Square Foot SGL Non-Vinyl 2017", "0", sPricingLookup, "", iPriceBookID)
                        End If
                        If curSFtotal <> 0 Then
                            curSFtotal = curSFtotal * multiplier_sq_ft
                            curBasePrice = curBasePrice + curSFtotal
                        End If
                        ' French casements end with the French oversize multiplier keyed by
                        ' pricing lookup, applied to the whole total.
                        If bIsFrenchCasement Then
                            Dim frenchFactor As Single = DataAccess.LookupPricingAttr("French CS Oversized Multiplier 2017", "0", sPricingLookup, "", iPriceBookID)
                            curBasePrice = curBasePrice * frenchFactor
                        End If
                    ElseIf bIsInswingCasement Or bIsInswingFrenchCasement Then
                        ' Inswing casements take the oversized inswing formula, with the French
                        ' multiplier only when the unit is also flagged as a French casement
                        ' priced as a casement.
                        curBasePrice = CSSharedFunctions.CustomValue("ReturnOversizedInswingCSBasePrice", oCommon, oWindow)
                        If bIsFrenchCasement And bIsFrenchCSpricedAsCS Then
                            Dim inswingFrenchFactor As Single = DataAccess.LookupPricingAttr("French CS Oversized Multiplier 2017", "0", sPricingLookup, "", iPriceBookID)
                            curBasePrice = curBasePrice * inswingFrenchFactor
                        End If
                    ElseIf bIsDHSHSliderSet Then
                        ' DH/SH units of the series compared here whose model string contains the
                        ' name tested use the DH formula instead of the charge build-up.
                        If strSeries = "Ultra Series" And (bIsDoubleHung Or bIsSingleHung) And sUnitModel.Contains("Sterling") Then
                            curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                        ElseIf bIsDHSHSliderSet Then
                            ' Other DH/SH/slider units are priced as base charge plus perimeter
                            ' charge plus area charge from the shared DH-SH-SL-TSL rows.
                            curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("DH-SH-SL Oversized Base Charge 2017", "0", strSeriesID, "", iPriceBookID)
                            curBasePrice = curRadiusStdWidthDeduct
                            curPFTotal = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized PF Charge 2017", "0", strSeriesID, "", iPriceBookID)
                            If curPFTotal <> 0 Then
                                curPFTotal = curPFTotal * multiplier
                                curBasePrice = curBasePrice + curPFTotal
                            End If
                            If bIsInsulatedGlassUnit Then
                                curSFtotal = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge INS 2017", "0", sPricingLookup, "", iPriceBookID)
                            Else
                                curSFtotal = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                            End If
                            If curSFtotal <> 0 Then
                                curSFtotal = curSFtotal * multiplier_sq_ft
                                curBasePrice = curBasePrice + curSFtotal
                            End If
                        End If
                    ElseIf bIsSashKitDH Or bIsSashKitMagnum Or (bIsDoubleHung Or bIsSingleHung) And bIsLooseSash And sUnitModel <> "XL Sterling" Then
                        ' DH sash kits and loose sash outside the first model string start from
                        ' the oversized sash-kit formula; Magnum sash kits keep the price reached
                        ' so far.
                        If sUnitModel <> "Magnum" And (bIsSashKitDH Or bIsLooseSash) Then
                            curRadiusStdWidthDeduct = CSSharedFunctions.CustomValue("ReturnOversizedSashKitPrice", oCommon, oWindow)
                            curBasePrice = curRadiusStdWidthDeduct
                        End If
                        ' The jambliner charge is per foot of height; it starts as the box height
                        ' in feet, and units that are not sash kits, or loose Magnum-model sashes,
                        ' use the sash height instead.
                        multiplier = boxsize_height_perft
                        ' Not binds tightest, then And, then Or, so this reads (not Magnum kit And
                        ' not sash kit) Or (Magnum model And loose sash And not Magnum kit). For a
                        ' height of 50 the multiplier is (50 − 2.4375) / 12 ≈ 3.96.
                        If Not bIsSashKitMagnum And Not bIsSashKit Or sUnitModel = "Magnum" And bIsLooseSash And Not bIsSashKitMagnum Then
                            multiplier = CSng((oWindow.Height - 2.4375) / 12)
                        End If
                        ' The jambliner rate is keyed by the nominal size string; DH kits and
                        ' loose sash need a real jambliner answer, while Magnum kits take their
                        ' own row.
                        If (bIsSashKitDH Or bIsLooseSash) And (sJambliner <> "No" And sJambliner <> "No Jambliner" And sJambliner <> "") And sUnitModel <> "Magnum" Then
                            curPFTotal = DataAccess.LookupPricingAttr("DH Sash Kit Oversized Jambliner 2017", "0", strSize, "", iPriceBookID)
                        ElseIf bIsSashKitMagnum Then
                            curPFTotal = DataAccess.LookupPricingAttr("Magnum DH Sash Kit Oversized Jambliner 2017", "0", strSize, "", iPriceBookID)
                        End If
                        ' curPFTotal is not reset before this product, so when neither lookup
                        ' above runs it carries whatever value an earlier block left in it.
                        Dim curJamblinerTotal As Single
                        curJamblinerTotal = curPFTotal * multiplier
                        curBasePrice = curBasePrice + curJamblinerTotal
                    ElseIf bIsTripleSliderSet Then
                        ' Triple sliders use their own base charge and the shared DH-SH-SL-TSL
                        ' per-foot and square-foot rows, built the same way as the DH/SH/slider
                        ' family.
                        curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("TSL Oversized Base Charge 2017", "0", strSeriesID, "", iPriceBookID)
                        curBasePrice = curRadiusStdWidthDeduct
                        curPFTotal = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized PF Charge 2017", "0", strSeriesID, "", iPriceBookID)
                        If curPFTotal <> 0 Then
                            curPFTotal = curPFTotal * multiplier
                            curBasePrice = curBasePrice + curPFTotal
                        End If
                        If bIsInsulatedGlassUnit Then
                            curSFtotal = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge INS 2017", "0", sPricingLookup, "", iPriceBookID)
                        Else
                            curSFtotal = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge SGL 2017", "0", sPricingLookup, "", iPriceBookID)
                        End If
                        If curSFtotal <> 0 Then
                            curSFtotal = curSFtotal * multiplier_sq_ft
                            curBasePrice = curBasePrice + curSFtotal
                        End If
                    ElseIf bIsSlidingDoorSet Then
                        ' For the series named here the series ID becomes the literal 27 before
                        ' the sliding door lookups, as for sliding door transoms at the start.
                        If strSeries = "VistaLuxe Collection" Then
                            strSeriesID = "27"
                        End If
                        ' Doors with the AFA hinging answer skip the charge build-up and take the
                        ' three-wide formula in the Else arm.
                        If sJamb <> "AFA" Then
                            If bIsOneWide And bIsCompleteUnit Then
                                curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GA Oversized Base Charge-1 wide 2017", "0", strSeriesID, "", iPriceBookID)
                            ElseIf bIsTwoWide And bIsCompleteUnit Then
                                curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GA Oversized Base Charge-2 wide 2017", "0", strSeriesID, "", iPriceBookID)
                            ElseIf bIsThreeWide And bIsCompleteUnit Then
                                curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GA Oversized Base Charge-3 wide 2017", "0", strSeriesID, "", iPriceBookID)
                            ElseIf bIsFourWide And bIsCompleteUnit Then
                                curRadiusStdWidthDeduct = DataAccess.LookupPricingAttr("GA Oversized Base Charge-4 wide 2017", "0", strSeriesID, "", iPriceBookID)
                            End If
                            ' The panel-count base charge is read only for complete units, but
                            ' this assignment runs regardless of which arm matched.
                            curBasePrice = curRadiusStdWidthDeduct
                            ' Loose frames and complete units add a perimeter charge over the box
                            ' perimeter.
                            If bIsLooseFrame Or bIsCompleteUnit Then
                                multiplier = box_size_per_ft
                                ' Three-wide doors use the outline of a one-panel and a two-panel
                                ' section instead: 108 wide by 80 high gives (36 + 80) × 2 / 12 ≈
                                ' 19.33 plus (72 + 80) × 2 / 12 ≈ 25.33, about 44.67 feet.
                                If bIsThreeWide Then
                                    multiplier = (oWindow.Width / 3 + oWindow.Height) * 2 / 12
                                    multiplier = multiplier + (oWindow.Width / 3 * 2 + oWindow.Height) * 2 / 12
                                End If
                                curPFTotal = DataAccess.LookupPricingAttr("GA Oversized PF Charge 2017", "0", strSeriesID, "", iPriceBookID)
                                If curPFTotal <> 0 Then
                                    curPFTotal = curPFTotal * multiplier
                                    curBasePrice = curBasePrice + curPFTotal
                                End If
                            End If
                            ' Units that are not loose frames add the oversized square-foot charge
                            ' from a named formula, once per panel for complete units or loose
                            ' sashes flagged SU all.
                            If Not bIsLooseFrame Then
                                curSFtotal = CSSharedFunctions.CustomValue("ReturnOversizedGASquareFootCharge", oCommon, oWindow)
                                ' And binds tighter than Or, so each test reads complete unit Or
                                ' (loose sash And SU all); a one-wide door or any other unit adds
                                ' the charge once.
                                If bIsTwoWide And (bIsCompleteUnit Or bIsLooseSash And bIsSUAll) Then
                                    curSFtotal = curSFtotal * 2
                                ElseIf bIsThreeWide And (bIsCompleteUnit Or bIsLooseSash And bIsSUAll) Then
                                    curSFtotal = curSFtotal * 3
                                ElseIf bIsFourWide And (bIsCompleteUnit Or bIsLooseSash And bIsSUAll) Then
                                    curSFtotal = curSFtotal * 4
                                End If
                                curBasePrice = curBasePrice + curSFtotal
                            End If
                        Else
                            ' Doors with the AFA hinging answer take the three-wide formula,
                            ' whatever their panel count.
                            curBasePrice = CSSharedFunctions.CustomValue("ReturnGardenAire3WideBasePrice", oCommon, oWindow)
                        End If
                        Dim gaSeriesName As String
                        Dim gaLookupValue As String
                        Dim gaFactor As String
                        Dim gaFactorValue As Single
                        gaSeriesName = strSeries
                        gaLookupValue = "-"
                        gaFactor = "-"
                        ' The panel-thickness factor runs again for oversized sliding doors, with
                        ' the same key, range check and step-1 upward rounding as for standard
                        ' ones.
                        If strSeries <> "VistaLuxe Collection" AndAlso (sPanelThickness = "2 1/4""" Or bIsLooseFrame And sConstructionType = "2 1/4""") Then
                            gaFactor = "2.25"
                            gaFactorValue = curWindow.LookupPricingAttr(gaSeriesName, "1682", gaFactor, gaLookupValue, iPriceBookID)
                            If (gaFactorValue > 0) And (gaFactorValue < 999) Then
                                curBasePrice = curBasePrice * gaFactorValue
                                curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
                            End If
                        End If
                    End If
                    ' Ellipse, gothic and oval units in the qualifying families add the extruded
                    ' form charge keyed by series ID.
                    If bIsEllipse Or bIsGothic Or bIsOval Then
                        Dim formCharge = DataAccess.LookupPricingAttr("Radius Form Charge - Extruded 2017", "0", strSeriesID, "", iPriceBookID)
                        curBasePrice = curBasePrice + formCharge
                    End If
                End If
                ' XL casement products outside the beveled direct set are priced by a cubic in
                ' pricePerIn, then by width and height adders, a discount gross-up and a venting
                ' charge.
                If sUnitModel.Contains("XL") And bIsCasementProduct And sFrameMaterial <> "Beveled Direct Set" Then
                    Dim dPriceCubed As Double
                    Dim dPriceSquared As Double
                    Dim sAttrName As String
                    Dim curCharge1 As Single
                    Dim curCharge2 As Single
                    Dim curCharge3 As Single
                    Dim curAdjustment As Single
                    Dim curWidthAdder As Single
                    Dim curHeightAdder As Single
                    ' With pricePerIn 84 the cube is 592704 and the square 7056; Double is used so
                    ' these powers keep their precision before the final CSng.
                    dPriceCubed = pricePerIn ^ 3
                    dPriceSquared = pricePerIn ^ 2
                    sAttrName = ""
                    curCharge1 = 0
                    curCharge2 = 0
                    curCharge3 = 0
                    curAdjustment = 0
                    curWidthAdder = 0
                    curHeightAdder = 0
                    sAttrName = "UIcharge1"
                    ' The four coefficients are read through the window's own lookup with 84 and
                    ' placeholder keys, one named attribute each.
                    curCharge1 = curWindow.LookupPricingAttr(sAttrName, "84", "-", "-", iPriceBookID)
                    sAttrName = "UIcharge2"
                    curCharge2 = curWindow.LookupPricingAttr(sAttrName, "84", "-", "-", iPriceBookID)
                    sAttrName = "UIcharge3"
                    curCharge3 = curWindow.LookupPricingAttr(sAttrName, "84", "-", "-", iPriceBookID)
                    sAttrName = "Adjustment"
                    curAdjustment = curWindow.LookupPricingAttr(sAttrName, "84", "-", "-", iPriceBookID)
                    ' The price is c1 × cube + c2 × square + c3 × pricePerIn + adjustment,
                    ' converted back to Single.
                    curBasePrice = CSng(curCharge1 * dPriceCubed + curCharge2 * dPriceSquared + curCharge3 * pricePerIn + curAdjustment)
                    ' The width is matched to the first bucket it does not exceed; for example 37
                    ' lands in Width42, exactly 42 also lands there, and anything over 60 uses
                    ' Width1000.
                    If oWindow.Width <= 24 Then
                        sAttrName = "Width24"
                    ElseIf oWindow.Width <= 30 Then
                        sAttrName = "Width30"
                    ElseIf oWindow.Width <= 36 Then
                        sAttrName = "Width36"
                    ElseIf oWindow.Width <= 42 Then
                        sAttrName = "Width42"
                    ElseIf oWindow.Width <= 48 Then
                        sAttrName = "Width48"
                    ElseIf oWindow.Width <= 54 Then
                        sAttrName = "Width54"
                    ElseIf oWindow.Width <= 60 Then
                        sAttrName = "Width60"
                    ElseIf oWindow.Width > 60 Then
                        sAttrName = "Width1000"
                    End If
                    ' Each adder is price / factor − price; for example 500 with a factor of 0.8
                    ' gives 625 − 500 = 125, and a factor of 1 gives 0. A factor of 0 would make
                    ' the adder infinite, since Single division does not throw.
                    curWidthAdder = curBasePrice / curWindow.LookupPricingAttr(sAttrName, "84", "-", "-", iPriceBookID) - curBasePrice
                    ' Height uses finer buckets up to 96; for example 73 lands in Height84 and
                    ' anything over 96 uses Height1000.
                    If oWindow.Height <= 24 Then
                        sAttrName = "Height24"
                    ElseIf oWindow.Height <= 30 Then
                        sAttrName = "Height30"
                    ElseIf oWindow.Height <= 36 Then
                        sAttrName = "Height36"
                    ElseIf oWindow.Height <= 42 Then
                        sAttrName = "Height42"
                    ElseIf oWindow.Height <= 48 Then
                        sAttrName = "Height48"
                    ElseIf oWindow.Height <= 54 Then
                        sAttrName = "Height54"
                    ElseIf oWindow.Height <= 60 Then
                        sAttrName = "Height60"
                    ElseIf oWindow.Height <= 72 Then
                        sAttrName = "Height72"
                    ElseIf oWindow.Height <= 84 Then
                        sAttrName = "Height84"
                    ElseIf oWindow.Height <= 96 Then
                        sAttrName = "Height96"
                    ElseIf oWindow.Height > 96 Then
                        sAttrName = "Height1000"
                    End If
                    ' Both adders are computed from the same polynomial price, so they add to each
                    ' other rather than compound.
                    curHeightAdder = curBasePrice / curWindow.LookupPricingAttr(sAttrName, "84", "-", "-", iPriceBookID) - curBasePrice
                    curBasePrice = curBasePrice + curWidthAdder + curHeightAdder
                    ' The price is grossed up by the dealer discount; 600 with a discount of 0.25
                    ' becomes 600 / 0.75 = 800.
                    curBasePrice /= 1 - curWindow.LookupPricingAttr("DealerDiscount", "84", "-", "-", iPriceBookID)
                    ' Hinging L or R adds the casement venting charge and V adds the awning
                    ' venting charge; any other answer, such as S, adds none.
                    If sJamb = "L" Or sJamb = "R" Then
                        curBasePrice += curWindow.LookupPricingAttr("VentingCS", "84", "-", "-", iPriceBookID)
                    ElseIf sJamb = "V" Then
                        curBasePrice += curWindow.LookupPricingAttr("VentingAW", "84", "-", "-", iPriceBookID)
                    End If
                End If
            End If

            ' Oversized DH/SH units of the XL model string checked here take the DH formula,
            ' replacing any oversize charges.
            If sUnitModel = "XL Sterling" And strSize = "Oversized" And (bIsDoubleHung Or bIsSingleHung) Then
                curBasePrice = CSSharedFunctions.CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
            End If

            ' Loose frames of that model are scaled by a frame multiplier and then get a sash add,
            ' each step rounded with step 1 upward; for example 400 × 0.7 gives 280, plus 35 gives
            ' 315.
            If sUnitModel = "XL Sterling" Then
                Dim sterlingFrameMult As Single = 0
                Dim sterlingSashAdd As Single = 0
                If bIsLooseFrame Then
                    sterlingFrameMult = DataAccess.LookupPricingAttr("DH XL Sterling Frame Mult 2017", "0", sPricingLookup, "", iPriceBookID)
                    curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice * sterlingFrameMult, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
                    sterlingSashAdd = DataAccess.LookupPricingAttr("DH XL Sterling Frame Sash Add 2017", "0", sPricingLookup, "", iPriceBookID)
                    curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice + sterlingSashAdd, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
                End If
            End If

            ' Oversized studios and transoms matching an XL profile add the oversized XL add from
            ' a named formula.
            If strSize = "Oversized" And (bIsDoubleSingleHungTransom Or bIsDoubleSingleHungStudio) And sUnitModel.Contains("Match XL") Then
                Dim sterlingAdd As Single
                sterlingAdd = CSSharedFunctions.CustomValue("ReturnOversizedSterlingAdd", oCommon, oWindow)
                curBasePrice = curBasePrice + sterlingAdd
            End If

            ' Rectangular swinging door transoms matching the inswing door profile take a factor
            ' read through the window's lookup with 634 and keyed by pricing lookup.
            If bIsSwingingDoorTransom And sUnitModel = "Match Inswing Door Profile" And bIsRectangle Then
                Dim inswingFactor As Single = 0
                inswingFactor = curWindow.LookupPricingAttr(sPricingLookup, "634", "-", "-", iPriceBookID)
                curBasePrice = curBasePrice * inswingFactor
            End If

            ' Swinging door transoms with a thick panel or frame take a frame-thickness
            ' multiplier, rounded with step 1 upward.
            If bIsSwingingDoorTransom And (sPanelThickness = "2 1/4""" Or sConstructionType = "2 1/4""") Then
                Dim xdFrameFactor As Single
                xdFrameFactor = DataAccess.LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", sPricingLookup, "", iPriceBookID)
                curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice * xdFrameFactor, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
            End If

            ' Sliding door transoms with a thick panel outside the named series take the series
            ' thickness factor, applied only when strictly between 0 and 999.
            If bIsSlidingDoorTransom And sPanelThickness = "2 1/4""" And strSeries <> "VistaLuxe Collection" Then
                Dim slFactor As String
                Dim slLookupValue As String
                Dim slSeriesName As String
                Dim slFactorValue As Single
                slFactor = "2.25"
                slLookupValue = "-"
                slSeriesName = strSeries
                slFactorValue = curWindow.LookupPricingAttr(slSeriesName, "1682", slFactor, slLookupValue, iPriceBookID)
                If (slFactorValue > 0) And (slFactorValue < 999) Then
                    curBasePrice = curBasePrice * slFactorValue
                    curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
                End If
            End If

            ' Tilt-turn units, model strings matched by this Contains test and oversized sliding
            ' doors round with step 1 and direction Up; every other unit rounds with step 0.05 and
            ' direction Up.
            If bIsTiltTurn Or sUnitModel.Contains("Majesta") Then
                curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
            ElseIf bIsSlidingDoor And bIsOversized Then
                curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
            Else
                curBasePrice = SharedLibrary.MathHelpers.Round(curBasePrice, 0.05, CommonLibrary.GeneralMath.RoundDirection.Up)
            End If

            ' The rounded price is the result for every unit that was not bIsForgent and did not
            ' leave through one of the early exits.
            fReturnPrice = curBasePrice
            Return fReturnPrice
        ElseIf bIsForgent = True Then
            ' bIsForgent units take their own formula directly, with none of the charges, factors
            ' or rounding above.
            curBasePrice = CSSharedFunctions.CustomValue("ReturnForgentBasePriceByFormula", oCommon, oWindow)
            fReturnPrice = curBasePrice
            Return fReturnPrice
        End If
    End Function


End Class
