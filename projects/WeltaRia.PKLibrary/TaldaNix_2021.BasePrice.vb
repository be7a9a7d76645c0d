' Works out the base price of one configured window or door unit from a price book. It classifies
' the unit once through the CC_ predicates, reads the question answers and size figures it needs,
' and then runs a fixed chain of sections that share one running total: casement, pocket and hung
' or slider, radius and geometric shapes, standard round tops, multi-wide sliding doors, door
' transoms, oversized model units, tilt-turn and generic oversized. Many branches assign the total
' rather than add to it, so when a unit matches several sections the last one run decides the
' price. The total is rounded once at the end and returned.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports ZALDETIA.PriceCore

Partial Public Class TaldaNix_2021

    Inherits VSAPKLibrary
#Region "BasePrice"
    ''' <summary>
    ''' Only oWindow describes the unit; oCommon is just passed on to the CustomValue size and price
    ''' calculations. The book ID is taken from the window's library object and passed to every
    ''' table lookup, so the same unit can price differently from one book to another.
    ''' Dimension-grid lookups take the unit's width and height as their two keys. Attribute lookups
    ''' take one or two string keys, such as the series ID, the nominal size answer, the frame type
    ''' or the pricing lookup answer.
    ''' </summary>
    Private Function BasePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        '//Define variables
        Dim bIsCustomSizeUnit As Boolean
        Dim bIsCustomHeightUnit As Boolean
        ' Holds the CC_IsOversized result. It shuts off several grid branches in the casement,
        ' hung and sliding-door sections and opens the generic oversized section near the end,
        ' which rebuilds the price from base, perimeter and square-foot charges.
        Dim bIsOversized As Boolean
        Dim bIsRemodSize As Boolean
        Dim bIsOversizedClassic As Boolean
        Dim bIsOversizedMajesta As Boolean
        Dim bIsCasementProduct As Boolean
        Dim bIsVinyl As Boolean
        Dim bDoubleHungProduct As Boolean 'Double Hung, Single Hung, Transom and Patio Door are all treated as DH
        Dim bIsCasement As Boolean
        Dim bIsAwning As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsCasementAwningPicture As Boolean
        Dim bIsCasementAwningTransom As Boolean
        Dim bIsInswingCasement As Boolean
        Dim bIsInswingFrenchCasement As Boolean
        Dim bIsCasementTransomPicture As Boolean
        Dim bIsOversizedCsPricedAsPicture As Boolean
        Dim bIsSashKit As Boolean
        Dim bIsDoubleSingleHungTransom As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsPocketWindow As Boolean
        Dim bIsDoubleSingleHungStudio As Boolean
        Dim bIsDoubleSlider As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsMajestaDH As Boolean
        Dim bIsMagnumProduct As Boolean
        Dim bIsOWClassic As Boolean
        Dim bIsTiltTurn As Boolean
        Dim bIsFoldingDoorOrWindow As Boolean
        Dim bIsInteriorDoor As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsSwingingDoorTransom As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsSlidingDoorTransom As Boolean
        Dim bIsCasementBay As Boolean
        Dim bIsCasementBow As Boolean
        Dim bIsDoubleHungBay As Boolean
        Dim bIsSingleHungBay As Boolean
        Dim bIsStudioOfDHSHBay As Boolean
        Dim bIsPictureOfCSBay As Boolean
        Dim bStandardRoundTop As Boolean
        Dim bIsSpecialRadius As Boolean
        Dim bIsSpecialGeoStat As Boolean
        Dim bIsSpecialGeoVent As Boolean
        Dim bIsSpecialGeo As Boolean
        Dim bIsStandardSizeBow As Boolean
        Dim bIsStandardSizeBay As Boolean
        Dim bIsFrenchCSpricedAsCS As Boolean
        Dim bIsInswgCSpricedAsCS As Boolean
        Dim bMultiWideCasementPricing As Boolean
        Dim bIsDHStudioSameSizeAsDH As Boolean
        Dim bIsSpecialRaisedPanelDoor As Boolean
        Dim bCSWideRadius As Boolean
        Dim bRadiusStdWidthDeduct As Boolean
        Dim bIsOctagonVent As Boolean
        Dim bIsCompleteUnit As Boolean
        Dim bIsLooseFrame As Boolean
        Dim bIsLooseSash As Boolean
        Dim bIsSUAll As Boolean
        Dim bIsQuarterRound As Boolean
        Dim bIsHalfRound As Boolean
        Dim bIsEllipse As Boolean
        Dim bIsOval As Boolean
        Dim bIsFullCircleOval As Boolean
        Dim bIsGothic As Boolean
        Dim bIsRectangle As Boolean
        Dim bIsThreeWide As Boolean
        Dim bIsOneWide As Boolean
        Dim bIsTwoWide As Boolean
        Dim bIsFourWide As Boolean
        Dim bIsInsulatedGlassUnit As Boolean
        ' Despite its name, this flag ends up True for every unit whose general shape is
        ' Rectangle, whatever its model. The oversized model section uses it to pick the studio
        ' and transom base, perimeter and square-foot rows.
        Dim bIS_MAJESTA_OR_MAGNUM_PUSHOUT As Boolean
        ' These two flags choose between the casement-style formula and the hung or slider formula
        ' in the generic oversized section. That section resets both to False before it decides,
        ' so no value carries over from an earlier call path.
        Dim bDoorBottomSetandMagnum, bOGdoorbottomsetandMagnum As Boolean
        ' These are set only inside the generic oversized section, where each one selects its own
        ' formula. bMagnumSashKitOversized also switches the jambliner rate and the length that
        ' rate is multiplied by.
        Dim bSashKitOversized, bMagnumSashKitOversized, bTripleSliderOversized, bSlidingDoorOversized As Boolean

        ' Running total shared by every section. A branch either replaces it with a fresh lookup
        ' or adds a charge to it, so a later replacing branch discards everything priced before
        ' it.
        Dim dTotalBasePrice As Single = 0
        ' Stays zero unless the unit has a Sash Split dimension. Hung branches compare it with
        ' exactly 0.5 to tell even splits from cottage-style splits, so a unit without that
        ' dimension is always treated as not evenly split.
        Dim dSashSplit As Single
        Dim sDimPanelStyle As String
        Dim dBaseCharge As Single
        Dim dPFCharge As Single
        Dim dSqFtCharge As Single
        ' Holds the rounded width plus the rounded height, which is half the outline of a
        ' rectangle. Only the pocket-window charge reads it.
        Dim dWindowPerimeterFt As Single
        Dim dWindowSqrFt As Single
        ' Keeps the geometric base charge of a vented special shape. The oversized casement
        ' formula starts its total afresh and can then add this amount back.
        Dim dNoGeoVentPricing As Single = 0
        ' General shape class of the unit's shape; only its Rectangle test is used, to set
        ' bIS_MAJESTA_OR_MAGNUM_PUSHOUT.
        Dim GMS As GeneralShapeTypes
        Dim BookID As Integer
        ' A second reference to the same Window object passed in, used for the dimension, shape
        ' and grille reads.
        Dim oWind As Window
        ' Passed to every dimension-grid lookup in this function.
        Dim ErrorCode As Data.PricingReturnCodes
        Dim sBasePriceSeries, sPanelStyle, sGrilleType, sModelName, sGrilleStyle As String
        Dim sCenterPicture, sNumSashInTransomFrame, sJambliner As String
        Dim sScreen, sSashMaterial, sConstruction, sHinge As String
        Dim sSeriesNam As String
        Dim sSeriesID As String
        Dim sShapeKey As String
        Dim dSashKitBoxSizeWidhtPerFt As Single
        Dim dSashKitBoxSizeHeightPerFt As Single
        Dim dSashKitSqFt As Single
        Dim dSashKitBoxSizeSqFt As Single
        ' Box-size perimeter from CalculateBoxSizePerFt. It is the default dPerimeter for the
        ' radius, geometric and oversized perimeter charges.
        Dim dSashKitBoxSizePerFt As Single
        ' Perimeter and area figures for model sash kits. They are used only for an oversized sash
        ' kit of a bIsMagnumProduct unit whose nominal size is oversized.
        Dim dMDHSashKitBoxSizePerFt As Single
        Dim dMDHSashKitBoxSizeSqFt As Single
        ' Holds the pocket-window rate that is multiplied by dWindowPerimeterFt.
        Dim tempfloat As Single
        ' Multiplier for every perimeter-foot rate. It starts as the box-size perimeter, and the
        ' model, tilt-turn and oversized sections each reassign it before their own perimeter
        ' charges, so each charge uses the figure set last.
        Dim dPerimeter As Single
        ' Multiplier for every square-foot rate. It is reassigned the same way as dPerimeter, from
        ' box size, rough opening or the French-casement leaf area, depending on the section.
        Dim dSqFt As Single
        Dim dBoxSizeSqFt As Single
        ' Reused for three different amounts: the multiplier for French casements, the multiplier
        ' for studios priced as hung units, and the amount subtracted for a standard-width radius.
        Dim dDeduct As Single
        Dim dRadiusWidthOgeeDirectSet As Single
        Dim dFormAddPrice As Single
        Dim dMagnumMajestaFormCharge As Single
        Dim dMultMDHSashKit, dMultMDHmagnum, dMultMDHOWclassic As Single
        Dim dMDHMagnumMultiplier, dStudioMajestaMultiplierRct, dSashKitMagnumMultiplier As Single
        Dim dMRDrubberOnlybasepriceRct As Single
        Dim dFinishedFrameSubsill, dFinishedFrameSubsillperFt As Single
        Dim dTotalPerimFt As Single
        Dim dTotalSqFt As Single
        Dim dJamblinerCharge As Single


#Region "One Time Variable and Lookup Assignment"

        ' Assigning the function name sets the return value. It is cleared here and set once more
        ' only at the very end, from the rounded total.
        BasePrice = 0
        dSashSplit = 0
        dBaseCharge = 0
        dPFCharge = 0
        dSqFtCharge = 0
        dDeduct = 0
        dMagnumMajestaFormCharge = 0
        oWind = oWindow
        ' The price book ID is read once and passed to every DataAccess lookup below.
        BookID = GetPriceBookID(oWindow.LibraryObject)
        ' Every classifier is evaluated once here and only these local copies are read afterwards.
        ' bStandardRoundTop is the only one changed later, by the casement section.
        bIsCustomSizeUnit = CC_IsCustomSizeUnit(oWindow)
        bIsCustomHeightUnit = CC_IsCustomHeightUnit(oWindow)
        bIsOversized = CC_IsOversized(oWindow)
        bIsRemodSize = CC_IsRemodSize(oWindow)
        bIsOversizedClassic = CC_IsOversizedOWClassic(oWindow)
        bIsOversizedMajesta = CC_IsOversizedMajestaDH(oWindow)
        bIsVinyl = CC_IsVinyl(oWindow)
        bIsCasementProduct = CC_IsCasementProduct(oWindow)
        bDoubleHungProduct = CC_IsDHProduct(oWindow)
        bIsCasement = CC_IsCasement(oWindow)
        bIsAwning = CC_IsAwning(oWindow)
        bIsFrenchCasement = CC_IsFrenchCasement(oWindow)
        bIsCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
        bIsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
        bIsInswingCasement = CC_IsInswingCasement(oWindow)
        bIsInswingFrenchCasement = CC_IsInswingFrenchCasement(oWindow)
        bIsCasementTransomPicture = CC_IsCasementTransomPicture(oWindow)
        bIsOversizedCsPricedAsPicture = CC_IsOversizedCsPricedAsPicture(oWindow)
        bIsSashKit = CC_IsSashKit(oWindow)
        bIsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oWindow)
        bIsDoubleHung = CC_IsDoubleHung(oWindow)
        bIsSingleHung = CC_IsSingleHung(oWindow)
        bIsPocketWindow = CC_IsPocketWindow(oWindow)
        bIsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(oWindow)
        bIsDoubleSlider = CC_IsDoubleSlider(oWindow)
        bIsTripleSlider = CC_IsTripleSlider(oWindow)
        bIsMajestaDH = CC_IsMajestaDH(oWindow)
        bIsMagnumProduct = CC_IsMagnumProduct(oWindow)
        bIsOWClassic = CC_IsOWClassic(oWindow)
        bIsTiltTurn = CC_IsTiltTurn(oWindow)
        bIsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(oWindow)
        bIsInteriorDoor = CC_IsInteriorDoor(oWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)
        bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
        bIsSlidingDoor = CC_IsSlidingDoor(oWindow)
        bIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
        bIsCasementBay = CC_IsCasementBay(oWindow)
        bIsCasementBow = CC_IsCasementBow(oWindow)
        bIsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        bIsSingleHungBay = CC_IsSingleHungBay(oWindow)
        bIsStudioOfDHSHBay = CC_IsStudioOfDHSHBay(oWindow)
        bIsPictureOfCSBay = CC_IsPictureOfCSBay(oWindow)
        bStandardRoundTop = CC_IsStandardRoundTop(oWindow)
        bIsSpecialRadius = CC_IsSpecialRadius(oWindow)
        bIsSpecialGeoStat = CC_IsSpecialGeoStat(oWindow)
        bIsSpecialGeoVent = CC_IsSpecialGeoVent(oWindow)
        bIsSpecialGeo = CC_IsSpecialGeo(oWindow)
        bIsStandardSizeBow = CC_IsStandardSizeBow(oWindow)
        bIsStandardSizeBay = CC_IsStandardSizeBay(oWindow)
        bIsFrenchCSpricedAsCS = CC_IsFrenchCSpricedAsCS(oWindow)
        bIsInswgCSpricedAsCS = CC_IsInswgCSpricedAsCS(oWindow)
        bMultiWideCasementPricing = CC_MultiWideCasementPricing(oWindow)
        bIsDHStudioSameSizeAsDH = CC_IsDHStudioSameSizeAsDH(oWindow)
        bIsSpecialRaisedPanelDoor = CC_IsSpecialRaisedPanelDoor(oWindow)
        ' bCSWideRadius and bRadiusStdWidthDeduct come from the same call, so they always hold the
        ' same value. The first gates the radius width deduct; the second is one of the studio
        ' conditions in the oversized model section.
        bCSWideRadius = CC_RadiusStdWidthDeduct(oWindow)
        bRadiusStdWidthDeduct = CC_RadiusStdWidthDeduct(oWindow)
        ' Only the approved-octagon test feeds the vent screen surcharge in the shape section.
        bIsOctagonVent = CC_IsApprovedOctagonVent(oWindow)
        bIsCompleteUnit = CC_IsCompleteUnit(oWindow)
        bIsLooseFrame = CC_IsLooseFrame(oWindow)
        bIsLooseSash = CC_IsLooseSash(oWindow)
        bIsSUAll = CC_IsSUAll(oWindow)
        bIsQuarterRound = CC_IsQuarterRound(oWindow)
        bIsHalfRound = CC_IsHalfRound(oWindow)
        bIsEllipse = CC_IsEllipse(oWindow)
        bIsOval = CC_IsOval(oWindow)
        bIsFullCircleOval = CC_IsFullCircleOval(oWindow)
        bIsGothic = CC_IsGothic(oWindow)
        bIsRectangle = CC_IsRectangle(oWindow)
        ' Nominal size answer. A value of "Oversized" gates most of the oversized logic, and other
        ' values serve as row keys in the book-size attribute tables for cottage units, remodel
        ' sliders and door transoms.
        sBasePriceSeries = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
        ' Glass answer. It is searched for "No Glass" and "Open" to leave out square-foot charges,
        ' and compared with "Single Glazed" for the model single-glazed deduct.
        sGrilleStyle = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        ' Pricing lookup answer. It is the row key for most multipliers and square-foot rates, and
        ' also for the pocket, tilt-turn and octagon screen charges.
        sGrilleType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False)
        sModelName = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        sCenterPicture = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True)
        ' Frame type answer, used as the column key for the geometric base charge and in the
        ' direct-set tests. It is overwritten with "Sash Set" for studios and casements, and again
        ' when it is empty.
        sDimPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
        sSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        sPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        ' Compared with "2 Sash in 1 Frame" to pick the two-sash door transom tables and the
        ' oversized multi-wide transom calculation.
        sNumSashInTransomFrame = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash in Transom Frame", True)
        ' Hinge answer. "S" and "Stationary" mark fixed units, and "AFA" sends three-wide sliding
        ' doors to a custom calculation. It is also the row key for the tilt-turn perimeter rate.
        sHinge = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        sConstruction = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Construction Type", True)
        ' Jambliner answer. Any value other than "No", "No Jambliner" or empty adds the oversized
        ' sash-kit jambliner charge.
        sJambliner = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Jambliner", True)
        ' Screen answer. It decides whether an approved octagon vent adds its screen charge.
        sScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
        sSeriesNam = oWindow.SeriesName
        sSeriesID = oWindow.SeriesID
        ' Series ID and shape ID joined with "||" into one row key for the geometric base charge.
        ' For example, series ID A1 and shape ID 7 give A1||7.
        sShapeKey = sSeriesID & "||" & oWindow.ShapeID

        ' Panel-count flags used only for sliding doors: they pick the grid in the multi-wide
        ' section and scale the oversized base and square-foot charges.
        bIsOneWide = CC_IsOneWide(oWindow)
        bIsTwoWide = CC_IsTwoWide(oWindow)
        bIsThreeWide = CC_IsThreeWide(oWindow)
        bIsFourWide = CC_IsFourWide(oWindow)
        ' Chooses between the insulated and single-glazed square-foot tables throughout.
        bIsInsulatedGlassUnit = CC_InsulatedGlassUnit(oWindow)

#End Region

        '================================    Special calculation area  ==================================

        dBoxSizeSqFt = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)
        dSashKitBoxSizePerFt = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", oCommon, oWindow)
        dMDHSashKitBoxSizePerFt = CSSharedFunctions.CustomValue("CalculateMDHSashKitBoxSizePerFt", oCommon, oWindow)
        dMDHSashKitBoxSizeSqFt = CSSharedFunctions.CustomValue("CalculateMDHSashKitBoxSizeSqFt", oCommon, oWindow)
        dSashKitSqFt = CSSharedFunctions.CustomValue("CalculateRoughOpeningPerFt4Sides", oCommon, oWindow)
        dSashKitBoxSizeSqFt = CustomValue("CalculateRoughOpeningSQFt", oCommon, oWindow)
        ' Width and height parts of the box perimeter. The height part is the jambliner length for
        ' oversized sash kits.
        dSashKitBoxSizeWidhtPerFt = CSSharedFunctions.CustomValue("CalculateBoxSizeWidthPerFt", oCommon, oWindow)
        dSashKitBoxSizeHeightPerFt = CSSharedFunctions.CustomValue("CalculateBoxSizeHeightPerFt", oCommon, oWindow)
        dWindowSqrFt = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)


        ' The Sash Split dimension is read only when the unit has one. Without this check a unit
        ' lacking it would fail on .Value instead of keeping the zero default.
        If Not oWind.Dimensions("Sash Split") Is Nothing Then
            dSashSplit = oWind.Dimensions("Sash Split").Value
        End If

        ' This initial False is replaced straight away by the shape test below.
        bIS_MAJESTA_OR_MAGNUM_PUSHOUT = False

        GMS = SharedLibrary.GetGeneralShape(oWind.Shape)

        bIS_MAJESTA_OR_MAGNUM_PUSHOUT = GMS = GeneralShapeTypes.Rectangle

        dBaseCharge = 0
        dPFCharge = 0
        dSqFtCharge = 0
        dWindowPerimeterFt = 0
        ' Each dimension is rounded through MathHelpers.Round before the two are added.
        dWindowPerimeterFt = SharedLibrary.MathHelpers.Round(oWindow.Width, 1, 2) + SharedLibrary.MathHelpers.Round(oWindow.Height, 1, 2)

        Dim bTDL_Radius_Gap As Boolean
        bTDL_Radius_Gap = False

        ' A grille application code of 20 switches the radius base, perimeter and square-foot
        ' rates to their TDL tables.
        If oWind.Grilleapp.GAI = 20 Then
            ' Under Option Strict Off the string "True" converts to the Boolean True.
            bTDL_Radius_Gap = "True"
        End If

        ' These are the defaults used by the shape section; the model, tilt-turn and oversized
        ' sections reassign them before their own charges.
        dPerimeter = dSashKitBoxSizePerFt
        dSqFt = dWindowSqrFt

        ' Studios, bay studios and casements are always looked up with the "Sash Set" frame type,
        ' whatever the Frame Type answer says.
        If bIsDoubleSingleHungStudio Or bIsStudioOfDHSHBay Or bIsCasement Then
            sDimPanelStyle = "Sash Set"
        End If
        ' A rectangular special-geometry stationary door transom is treated as oversized, so the
        ' later branches that test for an "Oversized" nominal size pick it up and it skips the
        ' book-size transom tables.
        If bIsSwingingDoorTransom And Not sBasePriceSeries = "Oversized" And bIsSpecialGeoStat And bIsRectangle Then
            sBasePriceSeries = "Oversized"
        End If
        '=================================  Special pricing area need to be here for all product ================================================
        If bIsCasementProduct Then

            ' A special-radius unit is never priced as a standard round top, so it takes the
            ' radius charges of the shape section instead of the round-top grids.
            If bIsSpecialRadius And bStandardRoundTop Then bStandardRoundTop = False

            ' Plain casement with none of the bow, bay, oversized, multi-wide, priced-as-picture
            ' or special-radius flags. It is priced straight from its series casement grid by
            ' width and height.
            If bIsCasement And bIsStandardSizeBow = False And bIsStandardSizeBay = False And bIsOversizedCsPricedAsPicture = False And bMultiWideCasementPricing = False And bIsOversized = False And bIsSpecialRadius = False Then
                ' And binds tighter than Or, so this branch is taken for the first series name on
                ' its own, or for a wood sash that also has the TDL radius code and is a loose
                ' sash. A series name that matches no branch leaves the total at zero.
                If sSeriesNam = "Heritage Series" Or sSashMaterial = "Wood" And bTDL_Radius_Gap And bIsLooseSash Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSBasePrices1 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSBasePrices1 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSBasePrices1 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bMultiWideCasementPricing And Not bIsAwning And Not bIsOversized And Not bIsCasementBay And Not bIsCasementBow Then
                ' Multi-wide casements that are not awnings, bays, bows or oversized take their
                ' whole price from the MultiWideCasementPrice calculation.
                dTotalBasePrice = CSSharedFunctions.CustomValue("MultiWideCasementPrice", oCommon, oWindow)
            ElseIf bIsCasementBay And Not bIsPictureOfCSBay And Not bIsStandardSizeBay And bIsOversized = False And bIsOversizedCsPricedAsPicture = False Or bIsCasementBow And Not bIsStandardSizeBow And bIsOversized = False Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSBasePrices1 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSBasePrices1 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSBasePrices1 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsFrenchCasement And bIsFrenchCSpricedAsCS And Not bIsOversized Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSBasePrices2 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSBasePrices2 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSBasePrices2 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
                ' French casements priced as casements take the second casement grid and then a
                ' multiplier keyed by the pricing lookup answer. For example, 400 from the grid
                ' times 1.5 gives 600.
                dDeduct = DataAccess.LookupPricingAttr("French CS Oversized Multiplier 2017", "0", sGrilleType, "", BookID)
                dTotalBasePrice = dTotalBasePrice * dDeduct
            ElseIf bIsFrenchCasement And bIsOversized = False Then
                If sSeriesNam = "Heritage Series" Then
                    ' Other French casements that are not oversized use the French grid of their
                    ' series with no multiplier.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageFrenchCSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicFrenchCSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraFrenchCSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf (bIsCasementAwningPicture Or bIsPictureOfCSBay Or bIsOversizedCsPricedAsPicture) And Not bIsSpecialRadius Then
                ' Standard picture pricing. The nominal size is not oversized (or the unit is an
                ' oversized casement priced as a picture), and the unit is either a stock-size
                ' non-bay unit or the picture unit of a non-standard bay.
                If (Not sBasePriceSeries = "Oversized" Or bIsOversizedCsPricedAsPicture) And (Not bIsCasementBay And Not bIsCustomSizeUnit Or bIsCasementBay And bIsPictureOfCSBay And Not bIsStandardSizeBay) Then
                    If sSeriesNam = "Heritage Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSPictureBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Classic Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSPictureBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Ultra Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSPictureBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    End If
                ElseIf (Not sBasePriceSeries = "Oversized" Or bIsOversizedCsPricedAsPicture) And Not bIsCasementBay And bIsCustomSizeUnit Then
                    If sSeriesNam = "Heritage Series" Then
                        ' Custom-size non-bay pictures use the special picture grid of their
                        ' series.
                        dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSPictureBasePricesSpecial 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Classic Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSPictureBasePricesSpecial 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Ultra Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSPictureBasePricesSpecial 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    End If
                ElseIf bIsCasementBay And Not bIsStandardSizeBay And (sCenterPicture = "Yes" And Not sBasePriceSeries = "Oversized" Or bIsOversizedCsPricedAsPicture) Then
                    ' A non-standard bay with a center picture that is not oversized, or any
                    ' oversized casement priced as a picture, still reads the ordinary picture
                    ' grid.
                    If sSeriesNam = "Heritage Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSPictureBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Classic Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSPictureBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Ultra Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSPictureBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    End If
                End If
            ElseIf bIsCasementAwningTransom And Not bIsSpecialRadius And Not bIsCustomSizeUnit Then
                ' Transoms with an oversized nominal size get nothing here; the shape section
                ' prices them from geometric charges instead.
                If Not sBasePriceSeries = "Oversized" Then
                    If sSeriesNam = "Heritage Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSTransomBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Classic Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSTransomBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Ultra Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSTransomBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    End If
                End If
            ElseIf bIsCasementAwningTransom And Not bIsSpecialRadius And bIsCustomSizeUnit = True Then
                ' Custom-size transoms use the special transom grid, again only when the nominal
                ' size is not oversized.
                If Not sBasePriceSeries = "Oversized" Then
                    If sSeriesNam = "Heritage Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSTransomBasePricesSpecial 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Classic Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSTransomBasePricesSpecial 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Ultra Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSTransomBasePricesSpecial 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    End If
                End If
            ElseIf bIsAwning And Not bIsSpecialRadius Then
                ' Awnings with an oversized nominal size are left to the shape section. Stock
                ' sizes and custom sizes read different grids.
                If Not sBasePriceSeries = "Oversized" Then
                    If Not bIsCustomSizeUnit Then
                        If sSeriesNam = "Heritage Series" Then
                            dTotalBasePrice = DataAccess.LookupPricingDim("HeritageAWBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                        ElseIf sSeriesNam = "Classic Series" Then
                            dTotalBasePrice = DataAccess.LookupPricingDim("ClassicAWBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                        ElseIf sSeriesNam = "Ultra Series" Then
                            dTotalBasePrice = DataAccess.LookupPricingDim("UltraAWBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                        End If
                    ElseIf bIsCustomSizeUnit = True Then
                        If sSeriesNam = "Heritage Series" Then
                            dTotalBasePrice = DataAccess.LookupPricingDim("HeritageAWBasePrices Non-std size 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                        ElseIf sSeriesNam = "Classic Series" Then
                            dTotalBasePrice = DataAccess.LookupPricingDim("ClassicAWBasePrices Non-std size 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                        ElseIf sSeriesNam = "Ultra Series" Then
                            dTotalBasePrice = DataAccess.LookupPricingDim("UltraAWBasePrices Non-std size 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                        End If
                    End If
                End If
            ElseIf bIsInswingCasement And bIsInswgCSpricedAsCS Then
                ' Inswing casements priced as casements take the regular casement grid, but only
                ' for the single series tested. Any other series leaves the total at zero.
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSBasePrices1 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsInswingCasement And sHinge = "S" And (oWindow.Width > 24.5 Or oWindow.Height > 72) Then
                ' A stationary inswing (hinge "S") wider than 24.5 or taller than 72 takes its
                ' price from a custom calculation. For example, a width of 26 takes this branch at
                ' any height.
                dTotalBasePrice = CustomValue("ReturnOversizedInswingCSBasePrice", oCommon, oWindow)
            ElseIf bIsInswingCasement Then
                If sSeriesNam = "Heritage Series" Then
                    ' Other inswing casements read the inswing grid, again only for the one series
                    ' tested.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageInswingCSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsInswingFrenchCasement And Not bIsInswgCSpricedAsCS And Not oWindow.Height > 72 Then
                ' French inswings taller than 72 match neither French inswing branch here. The
                ' generic oversized section may price them when the unit is also classed
                ' oversized.
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageInswgFrenchCSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsInswingFrenchCasement And bIsInswgCSpricedAsCS And Not oWindow.Height > 72 Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSBasePrices2 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            End If
        End If 'end if for check casement products
        '43754--------------------------
        If bIsPocketWindow Then
            ' Pocket windows: the rate is keyed by the pricing lookup answer and multiplied by
            ' dWindowPerimeterFt. With a rate of 4 and a rounded width and height summing to 80,
            ' this gives 320 before the fixed amount below is added.
            tempfloat = DataAccess.LookupPricingAttr("Pocket DH Base Charge 2017", "0", sGrilleType, "", BookID)
            ' The assignment discards any casement price. If the unit also passes the hung gate
            ' below, a matching grid branch there replaces this result.
            dTotalBasePrice = tempfloat * dWindowPerimeterFt
            ' A fixed amount from an attribute lookup is added on top of the per-length charge.
            Dim temp = DataAccess.LookupPricingAttr("Yes", "1686", "-", "-", BookID)
            dTotalBasePrice = dTotalBasePrice + temp
        End If
        ' Hung, slider, studio and transom products are grid priced here only when they are
        ' neither oversized nor special radius; those cases are rebuilt by the later charge
        ' sections.
        If bDoubleHungProduct And Not bIsOversized And Not bIsSpecialRadius Then
            ' The line continuation keeps this as one expression. Because And binds tighter than
            ' Or, it means an evenly split hung unit outside the three model strings, or a
            ' non-standard hung bay that is not a studio.
            If (bIsDoubleHung Or bIsSingleHung) And dSashSplit = 0.5 And Not bIsMajestaDH And Not (sModelName = "Magnum") And Not (sModelName = "Old World Classic") _
           Or (bIsDoubleHungBay Or bIsSingleHungBay) And Not bIsStandardSizeBay And Not bIsStudioOfDHSHBay Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsDoubleSingleHungStudio And (bIsDHStudioSameSizeAsDH = True And Not sSeriesNam = "Classic Series") Then
                ' Studios the same size as a hung unit take the hung grid, except in the series
                ' excluded in the condition, which falls through to the studio grid further down.
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
                ' The studio multiplier is skipped for special-geometry studios, which keep the
                ' unmultiplied hung grid price. Otherwise, for example, a grid price of 300 times
                ' 0.9 gives 270.
                If Not sSeriesNam = "Classic Series" And bIsDoubleSingleHungStudio And Not bIsSpecialRadius And Not bIsSpecialGeo And bIsDHStudioSameSizeAsDH Then
                    dDeduct = DataAccess.LookupPricingAttr("DHStudio Priced As DH Multiplier 2017", "0", sGrilleType, "", BookID)
                    dTotalBasePrice = dTotalBasePrice * dDeduct
                End If

            ElseIf bIsSashKit And Not bIsMagnumProduct And dSashSplit = 0.5 Then
                ' Evenly split sash kits that are not bIsMagnumProduct use the sash-kit grid of
                ' their series.
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHSashKitPrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHSashKitPrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHSashKitPrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf (bIsDoubleHung Or bIsSingleHung) And (Not (sModelName = "Old World Classic") And Not (sModelName = "Magnum") And Not (sModelName = "Majesta") And bIsCustomSizeUnit = False And Not dSashSplit = 0.5) Then
                ' Cottage hung units (split other than 0.5) in book sizes are priced by series ID
                ' and nominal size rather than by width and height.
                dTotalBasePrice = DataAccess.LookupPricingAttr("DH Cottage Style Base Charge - book sizes 2017", "0", sSeriesID, sBasePriceSeries, BookID)

            ElseIf (bIsDoubleHung Or bIsSingleHung) And (Not (sModelName = "Old World Classic") And Not (sModelName = "Magnum") And Not (sModelName = "Majesta") And bIsCustomSizeUnit = True And Not dSashSplit = 0.5) Then
                If sSeriesNam = "Heritage Series" Then
                    ' Custom-size cottage hung units fall back to the ordinary hung grid by width
                    ' and height.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsSashKit And (Not (sModelName = "Old World Classic") And Not (sModelName = "Magnum") And Not (sModelName = "Majesta") And bIsCustomSizeUnit = False And Not dSashSplit = 0.5) Then
                ' Book-size cottage sash kits read a table keyed by series ID and nominal size.
                dTotalBasePrice = DataAccess.LookupPricingAttr("DH Sash Kit Standard Cottage Base Price 2017", "0", sSeriesID, sBasePriceSeries, BookID)

            ElseIf bIsSashKit And (Not (sModelName = "Old World Classic") And Not (sModelName = "Magnum") And Not (sModelName = "Majesta") And bIsCustomSizeUnit = True And Not dSashSplit = 0.5) Then
                If sSeriesNam = "Heritage Series" Then
                    ' Custom-size cottage sash kits use the sash-kit grid by width and height.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHSashKitPrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHSashKitPrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHSashKitPrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If

            ElseIf bIsDoubleSlider And Not bIsRemodSize Then
                ' Double sliders that are not remodel sizes read the slider grid of their series.
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageSLBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicSLBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraSLBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf (bIsDoubleSlider = True Or bIsTripleSlider = True) And bIsRemodSize = True Then
                If sSeriesNam = "Heritage Series" Then
                    ' Remodel-size double and triple sliders are priced by nominal size. Only two
                    ' series have tables, so the third leaves the total as it was.
                    dTotalBasePrice = DataAccess.LookupPricingAttr("Heritage Remod Slider Base Prices 2017", "0", sBasePriceSeries, "", BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("Ultra Remod Slider Base Prices 2017", "0", sBasePriceSeries, "", BookID)
                End If
            ElseIf bIsTripleSlider = True Then
                If sSeriesNam = "Heritage Series" Then
                    ' Triple sliders that are not remodel sizes use the triple-slider grid.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageTSLBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicTSLBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraTSLBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsDoubleSingleHungStudio And (bIsDHStudioSameSizeAsDH = False Or (bIsDHStudioSameSizeAsDH And sSeriesNam = "Classic Series")) Then
                If sSeriesNam = "Heritage Series" Then
                    ' Studios that differ in size from a hung unit, or same-size studios in the
                    ' excluded series, use the studio grid.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsStudioOfDHSHBay And (Not bIsStandardSizeBay Or Not bIsCompleteUnit) Then
                If sSeriesNam = "Heritage Series" Then
                    ' Studio units in a bay use the studio grid unless the bay is both standard
                    ' size and a complete unit.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHSBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If

            ElseIf bIsDoubleSingleHungTransom And bIsRectangle Then
                If sSeriesNam = "Heritage Series" Then
                    ' Rectangular hung transoms use the transom grid; round-top transoms are
                    ' priced in the round-top section.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHTBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHTBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHTBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf sModelName = "Magnum" Or sModelName = "Majesta" Or sModelName = "Old World Classic" Then
                ' Model units. And binds tighter than Or, so this covers any stock-size hung unit
                ' or stock-size sash kit. Only two series have tables, and the other leaves the
                ' total as it was.
                If (Not bIsCustomSizeUnit) And (bIsDoubleHung Or bIsSingleHung) Or bIsSashKit And Not bIsCustomSizeUnit Then
                    If sSeriesNam = "Heritage Series" And Not bIsSashKit Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("HeritageMDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Heritage Series" And bIsSashKit Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("Heritage MDH Sash Kit Base Prices NonStd 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Ultra Series" And Not bIsSashKit Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("UltraMDHBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Ultra Series" And bIsSashKit Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("Ultra MDH Sash Kit Base Prices Std Size 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                    End If
                ElseIf bIsCustomSizeUnit And (bIsDoubleHung Or bIsSingleHung) Or bIsSashKit And bIsCustomSizeUnit Then
                    ' Custom sizes use the non-standard model grid. A sash kit is looked up 2.125
                    ' wider and 3.125 taller, so a 30 by 50 kit reads the 32.125 by 53.125 cell.
                    Dim Width2 As Single
                    Dim Height2 As Single
                    Width2 = oWindow.Width
                    Height2 = oWindow.Height

                    If bIsSashKit Then
                        Width2 = Width2 + 2.125
                        Height2 = Height2 + 3.125
                    End If
                    If sSeriesNam = "Heritage Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("HeritageMDHBasePricesNonStd 2017", "0", Width2, Height2, ErrorCode, BookID)
                    ElseIf sSeriesNam = "Ultra Series" Then
                        dTotalBasePrice = DataAccess.LookupPricingDim("UltraMDHBasePricesNonStd 2017", "0", Width2, Height2, ErrorCode, BookID)
                    End If
                End If
                ' Only the first matching multiplier is applied. The sash-kit multiplier is
                ' skipped for oversized nominal sizes, and the other two are skipped when the unit
                ' is classed oversized for that model.
                If bIsSashKit And Not sBasePriceSeries = "Oversized" And sModelName = "Magnum" Then
                    dMultMDHSashKit = DataAccess.LookupPricingAttr("Magnum Sash Kit Multiplier 2017", "0", sGrilleType, "", BookID)
                    dTotalBasePrice = dTotalBasePrice * dMultMDHSashKit

                ElseIf bIsMajestaDH And Not bIsOversizedMajesta Then
                    dMultMDHmagnum = 0
                    ' Cleared before the lookup; the row is keyed by the model answer, so each
                    ' model has its own multiplier.
                    dMultMDHmagnum = DataAccess.LookupPricingAttr("Magnum OW Classic\Majesta Multiplier 2017", "0", sModelName, "", BookID)

                    dTotalBasePrice = dTotalBasePrice * dMultMDHmagnum
                ElseIf sModelName = "Old World Classic" And Not bIsOversizedClassic Then
                    dMultMDHOWclassic = DataAccess.LookupPricingAttr("Magnum OW Classic\Majesta Multiplier 2017", "0", sModelName, "", BookID)
                    ' A loose sash of this model keeps the unmultiplied grid price.
                    If bIsLooseSash = False Then
                        dTotalBasePrice = dTotalBasePrice * dMultMDHOWclassic
                    End If
                End If
            End If
        End If
        ' Radius and geometric section, run for every unit that is not a standard round top, plain
        ' rectangles included. All three charges are zero on entry, and any charge whose
        ' conditions do not match stays zero and adds nothing.
        If Not bStandardRoundTop Then

            ' Square-foot charges in this section use the box-size area.
            dSqFt = dBoxSizeSqFt
            ' An empty frame type answer defaults to "Sash Set" so the geometric lookup keyed by
            ' frame type still has a column key.
            If sDimPanelStyle = "" Then
                sDimPanelStyle = "Sash Set"
            End If
            ' Radius base charge keyed by series ID and shape, read from the TDL table when the
            ' grille code set the TDL gap flag. bIsMajestaDH, bIsOWClassic and bIsMagnumProduct
            ' units are priced in the model section instead.
            If bIsSpecialRadius And Not bIsMajestaDH And Not bIsOWClassic And Not bIsMagnumProduct Then
                'The Radius pricing is different for TDL product than other non-vinyl products
                If bTDL_Radius_Gap Then
                    dBaseCharge = DataAccess.LookupPricingAttr("RadiusBaseChargeTDL 2017", "0", sSeriesID, oWindow.Shape, BookID)
                Else
                    dBaseCharge = DataAccess.LookupPricingAttr("RadiusBaseCharge 2017", "0", sSeriesID, oWindow.Shape, BookID)
                End If
            ElseIf bIsSpecialGeo And Not bIsSpecialGeoVent And Not bIsCasement And Not bIsAwning And Not bIsOWClassic And Not bIsMagnumProduct And Not bIsMajestaDH Then
                ' Fixed special geometry outside casements, awnings and the model products reads
                ' the geometric base charge by shape key and frame type.
                dBaseCharge = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShapeKey, sDimPanelStyle, BookID) 'changes for Radius/Geo path price in Bulk 
            ElseIf bIsSlidingDoorTransom Then
                ' Door transoms in this section always read the geometric base charge, whatever
                ' their shape or size.
                dBaseCharge = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShapeKey, sDimPanelStyle, BookID)
            ElseIf bIsSpecialGeoVent Then
                dBaseCharge = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShapeKey, sDimPanelStyle, BookID)
                ' The vented geometric base charge is copied before any screen charge is added, so
                ' the oversized casement formula can reuse it without the screen.
                dNoGeoVentPricing = dBaseCharge
                ' The screen charge applies only when the screen answer is not "Prep", does not
                ' contain "No" and is not empty.
                If bIsOctagonVent And Not sScreen = "Prep" And Not sScreen.Contains("No") And Not sScreen = "" Then

                    dBaseCharge = dBaseCharge + DataAccess.LookupPricingAttr("Geo Venting Octagon Screen 2017", "0", sGrilleType, "", BookID)

                End If
            ElseIf (bIsCasementAwningPicture Or bIsCasementAwningTransom Or bIsDoubleSingleHungTransom Or bIsSwingingDoorTransom) And sBasePriceSeries = "Oversized" And bIsRectangle Then
                If sBasePriceSeries = "Oversized" And bIsRectangle Then
                    ' Oversized rectangular pictures and transoms take the geometric base charge,
                    ' since their grid branches above were skipped.
                    dBaseCharge = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShapeKey, sDimPanelStyle, BookID)
                End If
            ElseIf (bIsCasement Or bIsAwning) And (sHinge = "Stationary" Or sHinge = "S") And sBasePriceSeries = "Oversized" And bIsRectangle And Not bIsOversizedCsPricedAsPicture Then
                ' Fixed casements or awnings with an oversized nominal size that are not priced as
                ' pictures use the geometric base charge.
                dBaseCharge = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShapeKey, sDimPanelStyle, BookID)

            ElseIf (bIsDoubleSingleHungStudio Or bIsStudioOfDHSHBay) And sBasePriceSeries = "Oversized" And bIsRectangle Then
                ' Oversized rectangular studios, whether standalone or in a bay, also take the
                ' geometric base charge.
                dBaseCharge = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShapeKey, sDimPanelStyle, BookID)

            ElseIf (bIsCasement Or bIsAwning) And (sHinge = "Stationary" Or sHinge = "S") And bIsSpecialGeoStat Then
                ' Fixed casements or awnings of a special geometric shape read the same geometric
                ' row.
                dBaseCharge = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShapeKey, sDimPanelStyle, BookID)
            ElseIf bIsPictureOfCSBay And sBasePriceSeries = "Oversized" Then
                ' The oversized picture unit of a casement bay reads the geometric base charge.
                dBaseCharge = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl 2017", "0", sShapeKey, sDimPanelStyle, BookID)
            End If


            ' The base charge is added on top of any grid price set above. For an oversized
            ' casement transom that grid price is zero, so the total becomes the base charge
            ' alone.
            If Not dBaseCharge = 0 Then dTotalBasePrice = dTotalBasePrice + dBaseCharge


            '================================    Perimeter Footage calculation area  ==================================

            If bIsSpecialRadius And Not bTDL_Radius_Gap Then
                ' Perimeter rates are per foot and keyed by series ID; radius units use the
                ' non-vinyl or TDL table depending on the grille code.
                dPFCharge = DataAccess.LookupPricingAttr("RadiusPF Non-Vinyl 2017", "0", sSeriesID, "", BookID)
            ElseIf bIsSpecialRadius And bTDL_Radius_Gap Then
                dPFCharge = DataAccess.LookupPricingAttr("RadiusPF TDL 2017", "0", sSeriesID, "", BookID)
            ElseIf Not bIsAwning And Not bIsCasement And bIsSpecialGeoStat Then
                ' Fixed special geometry other than casements and awnings reads the geometric
                ' perimeter rate by series ID and frame type.
                dPFCharge = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl 2017", "0", sSeriesID, sDimPanelStyle, BookID)
            ElseIf bIsCasementAwningPicture Or bIsCasementAwningTransom Or bIsDoubleSingleHungTransom Or bIsSlidingDoorTransom Or bIsSwingingDoorTransom Or bIsPictureOfCSBay Then
                ' Pictures, transoms and bay pictures get a perimeter rate only when their nominal
                ' size is oversized.
                If sBasePriceSeries = "Oversized" Then
                    dPFCharge = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl 2017", "0", sSeriesID, sDimPanelStyle, BookID)
                End If
            ElseIf (bIsAwning Or bIsCasement) And sHinge = "S" And sBasePriceSeries = "Oversized" And Not bIsOversizedCsPricedAsPicture Then
                ' Fixed casements and awnings read the casement variant of the geometric perimeter
                ' rate.
                dPFCharge = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Casement 2017", "0", sSeriesID, "", BookID)
            ElseIf (bIsDoubleSingleHungStudio Or bIsStudioOfDHSHBay) And sBasePriceSeries = "Oversized" Then
                dPFCharge = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Casement 2017", "0", sSeriesID, "", BookID)
            ElseIf (bIsAwning Or bIsCasement) And bIsSpecialGeoStat Then
                dPFCharge = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Casement 2017", "0", sSeriesID, "", BookID)
            End If

            ' Turns the per-foot rate into a charge. For example, a rate of 3.5 times a 16-foot
            ' box perimeter gives 56.
            If Not dPFCharge = 0 Then dPFCharge = dPerimeter * dPFCharge

            '================================    SqFt calculation area  ==================================
            If bIsSpecialRadius And bIsInsulatedGlassUnit And Not bTDL_Radius_Gap Then
                ' Square-foot rates depend on glazing: insulated and single-glazed tables, with a
                ' TDL variant only for insulated radius glass.
                dSqFtCharge = DataAccess.LookupPricingAttr("Radius SqrFt Non-Vinyl INS 2017", "0", sGrilleType, "", BookID)
            ElseIf bIsSpecialRadius And bIsInsulatedGlassUnit And bTDL_Radius_Gap Then 'for TDL
                dSqFtCharge = DataAccess.LookupPricingAttr("Radius SqrFt Ultra TDL INS 2017", "0", sGrilleType, "", BookID)
            ElseIf bIsSpecialRadius And Not bIsInsulatedGlassUnit Then
                dSqFtCharge = DataAccess.LookupPricingAttr("Radius SqrFt Non-Vinyl SGL 2017", "0", sGrilleType, "", BookID)
            ElseIf bIsSpecialGeoStat And bIsInsulatedGlassUnit Then
                ' Geometric square-foot rates are keyed by shape ID instead of the pricing lookup
                ' answer.
                dSqFtCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", BookID) 'changes for Radius/Geo path price in Bulk 
            ElseIf bIsOversized And bIsInsulatedGlassUnit And bIsSwingingDoorTransom And bIsRectangle Then
                ' Oversized rectangular door transoms that are not special geometry read the same
                ' geometric square-foot tables.
                dSqFtCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", BookID)
            ElseIf bIsSpecialGeoStat And Not bIsInsulatedGlassUnit Then
                dSqFtCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oWindow.ShapeID, "", BookID) 'changes for Radius/Geo path price in Bulk 
            ElseIf bIsOversized And Not bIsInsulatedGlassUnit And bIsSwingingDoorTransom And bIsRectangle Then
                dSqFtCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oWindow.ShapeID, "", BookID)
            ElseIf bIsCasementAwningPicture Or bIsCasementAwningTransom Or bIsDoubleSingleHungTransom Or bIsDoubleSingleHungStudio Or bIsStudioOfDHSHBay Or bIsPictureOfCSBay Then
                ' Pictures, transoms and studios get a square-foot rate only as oversized
                ' rectangles, split by glazing.
                If Not bIsInsulatedGlassUnit And bIsRectangle And sBasePriceSeries = "Oversized" Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oWindow.ShapeID, "", BookID) 'changes for Radius/Geo path price in Bulk 
                ElseIf bIsInsulatedGlassUnit And bIsRectangle And sBasePriceSeries = "Oversized" Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", BookID) 'changes for Radius/Geo path price in Bulk 
                End If
            ElseIf bIsSlidingDoorTransom And Not bIsInsulatedGlassUnit And bIsRectangle Then
                ' Rectangular sliding-door transoms pick the single-glazed or insulated geometric
                ' rate.
                dSqFtCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oWindow.ShapeID, "", BookID)
            ElseIf bIsRectangle And sBasePriceSeries = "Oversized" And sHinge = "Stationary" And Not bIsOversizedCsPricedAsPicture And (bIsCasement Or bIsAwning) Then
                ' This fixed-casement branch tests only for "Stationary", so a hinge answer of "S"
                ' gets no square-foot rate here.
                dSqFtCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oWindow.ShapeID, "", BookID)
            ElseIf bIsSlidingDoorTransom And bIsInsulatedGlassUnit And bIsRectangle Then
                dSqFtCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", BookID)
            ElseIf bIsRectangle And sBasePriceSeries = "Oversized" And Not bIsOversizedCsPricedAsPicture And sHinge = "Stationary" And bIsInsulatedGlassUnit And (bIsCasement Or bIsAwning) Then
                dSqFtCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oWindow.ShapeID, "", BookID)
            End If

            ' Turns the per-square-foot rate into a charge. For example, 12 times 10.5 square feet
            ' gives 126.
            If Not dSqFtCharge = 0 Then dSqFtCharge = dSqFt * dSqFtCharge
            ' Fixed special geometry replaces the total with base plus perimeter charge. This
            ' drops any grid price and the base charge already added above, so the base charge is
            ' counted once.
            If bIsSpecialGeoStat Then dTotalBasePrice = dBaseCharge + dPFCharge
            ' The glass charge is left out when the glass answer mentions "No Glass".
            If bIsSpecialGeoStat And Not sGrilleStyle.Contains("No Glass") Then dTotalBasePrice = dTotalBasePrice + dSqFtCharge
            ' The perimeter charge enters the total only through this block, the special-geometry
            ' line above or the radius lines below; in any other case a computed perimeter charge
            ' is not added.
            If bIsCasementAwningPicture Or bIsCasementAwningTransom Or bIsDoubleSingleHungTransom Or bIsDoubleSingleHungStudio Or bIsStudioOfDHSHBay Or bIsPictureOfCSBay Then
                If bIsRectangle And sBasePriceSeries = "Oversized" Then
                    dTotalBasePrice = dTotalBasePrice + dPFCharge
                End If
            ElseIf bIsRectangle And sBasePriceSeries = "Oversized" And Not bIsOversizedCsPricedAsPicture And sHinge = "Stationary" And (bIsCasement Or bIsAwning) Then
                ' Fixed oversized rectangular casements and awnings add their perimeter charge;
                ' again only "Stationary" matches, not "S".
                dTotalBasePrice = dTotalBasePrice + dPFCharge
            ElseIf bIsSlidingDoorTransom And bIsRectangle Then
                ' Rectangular sliding-door transoms add their perimeter charge at any nominal
                ' size.
                dTotalBasePrice = dTotalBasePrice + dPFCharge
            ElseIf bIsOversized And bIsSwingingDoorTransom And bIsRectangle And Not bIsSpecialGeoStat Then
                ' Oversized rectangular door transoms that are not special geometry add the
                ' perimeter charge here, since the special-geometry line above did not run for
                ' them.
                dTotalBasePrice = dTotalBasePrice + dPFCharge
            End If

            ' Square-foot charges follow the same cases as the perimeter charges above, and each
            ' one is skipped when the glass answer mentions "No Glass".
            If bIsCasementAwningPicture Or bIsCasementAwningTransom Or bIsDoubleSingleHungTransom Or bIsDoubleSingleHungStudio Or bIsStudioOfDHSHBay Or bIsPictureOfCSBay Then
                If bIsRectangle And sBasePriceSeries = "Oversized" And Not sGrilleStyle.Contains("No Glass") Then
                    dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                End If
            ElseIf bIsRectangle And sBasePriceSeries = "Oversized" And sHinge = "Stationary" And Not bIsOversizedCsPricedAsPicture And (bIsCasement Or bIsAwning) Then
                If Not sGrilleStyle.Contains("No Glass") Then
                    dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                End If
            ElseIf bIsSlidingDoorTransom And bIsRectangle And Not sGrilleStyle.Contains("No Glass") Then
                dTotalBasePrice = dTotalBasePrice + dSqFtCharge
            ElseIf bIsOversized And bIsSwingingDoorTransom And bIsRectangle And Not sGrilleStyle.Contains("No Glass") And Not bIsSpecialGeoStat Then
                dTotalBasePrice = dTotalBasePrice + dSqFtCharge
            End If
            ' Radius units outside the model products add their perimeter charge here.
            If bIsSpecialRadius And Not bIsOWClassic And Not bIsMagnumProduct And Not bIsMagnumProduct Then 'changes for Radius/Geo path price in Bulk 
                dTotalBasePrice = dTotalBasePrice + dPFCharge
            End If
            ' Radius units also add their square-foot charge here, with no glass test, unlike the
            ' geometric cases above.
            If bIsSpecialRadius And Not bIsOWClassic And Not bIsMagnumProduct And Not bIsMagnumProduct Then 'changes for Radius/Geo path price in Bulk 
                dTotalBasePrice = dTotalBasePrice + dSqFtCharge
            End If


            ' Standard-width radius units subtract a deduct keyed by the pricing lookup answer,
            ' except for direct-set frame types, loose frames and the model products.
            If bCSWideRadius Then
                If Not sDimPanelStyle = "OGEE Direct Set" And Not sDimPanelStyle = "Beveled Direct Set" And Not bIsLooseFrame And Not bIsOWClassic And Not bIsMagnumProduct And Not bIsMagnumProduct Then
                    dDeduct = DataAccess.LookupPricingAttr("Radius Standard Width Deduct 2017", "0", sGrilleType, "", BookID)
                    ' For example, a total of 850 with a deduct of 40 becomes 810.
                    dTotalBasePrice = dTotalBasePrice - dDeduct

                End If

            End If

            '================================    Done perimeter and SqFt calculation Add line Price area  =============================
            If sSeriesNam = "Ultra Series" And (sDimPanelStyle = "Direct Set" Or sDimPanelStyle = "OGEE Direct Set" Or sDimPanelStyle = "Beveled Direct Set") AndAlso bIsSpecialRadius And Not bIsMagnumProduct And Not bIsMagnumProduct Then

                ' Direct-set radius units in the last series are scaled by a multiplier keyed by
                ' frame type and then rounded.
                dRadiusWidthOgeeDirectSet = DataAccess.LookupPricingAttr("Ultra Radius Direct Set Multiplier 2017", "0", sDimPanelStyle, "", BookID)
                dTotalBasePrice = dTotalBasePrice * dRadiusWidthOgeeDirectSet
                dTotalBasePrice = SharedLibrary.MathHelpers.Round(dTotalBasePrice, 1, 2)
            End If
            If sSeriesNam = "Classic Series" And bIsSpecialRadius Then
                If bIsEllipse Or bIsGothic Or bIsOval Then
                    ' Ellipse, gothic and oval radius shapes add a form charge keyed by series ID.
                    ' In the second series tested, model products are excluded.
                    dFormAddPrice = DataAccess.LookupPricingAttr("Radius Form Charge - Extruded 2017", "0", sSeriesID, "", BookID)
                    dTotalBasePrice = dTotalBasePrice + dFormAddPrice
                End If
            ElseIf sSeriesNam = "Ultra Series" And bIsSpecialRadius And Not bIsMajestaDH And Not bIsMagnumProduct Then
                If bIsEllipse Or bIsGothic Or bIsOval Then
                    dFormAddPrice = DataAccess.LookupPricingAttr("Radius Form Charge - Extruded 2017", "0", sSeriesID, "", BookID)
                    dTotalBasePrice = dTotalBasePrice + dFormAddPrice
                End If
            End If
        End If
        ' Standard round tops are priced from shape-specific grids by width and height. A matching
        ' branch replaces whatever total the earlier sections left.
        If bStandardRoundTop Then
            ' Units of the model excluded in the condition skip these transom grids and keep their
            ' earlier total.
            If bIsCasementAwningTransom And bIsQuarterRound And Not sModelName = "Match Push Out Profile" Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSTransomQuarterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSTransomQuarterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSTransomQuaterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsCasementAwningTransom And bIsHalfRound And Not sModelName = "Match Push Out Profile" Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsCasementAwningTransom And bIsEllipse And Not sModelName = "Match Push Out Profile" Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageCSTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicCSTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraCSTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsDoubleSingleHungTransom And bIsEllipse Then
                If sSeriesNam = "Heritage Series" Then
                    ' Hung transoms in ellipse, half-round and quarter-round shapes each have
                    ' their own grid per series.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsDoubleSingleHungTransom And bIsHalfRound Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsDoubleSingleHungTransom And bIsQuarterRound Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageDHTransomQuarterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicDHTransomQuarterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraDHTransomQuarterCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsSlidingDoorTransom And bIsEllipse Then
                If sSeriesNam = "Heritage Series" Then
                    ' Sliding-door transoms with round tops use patio transom grids by width and
                    ' height.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageSLPatioTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicSLPatioTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraSLPatioTransomEllipseBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsSlidingDoorTransom And bIsHalfRound Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageSLPatioTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicSLPatioTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraSLPatioTransomHalfCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsSwingingDoorTransom And bIsEllipse Then
                If sSeriesNam = "Heritage Series" Then
                    ' Door transoms with round tops are priced by nominal size, not by width and
                    ' height.
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Elipse Wood 2017", "0", sBasePriceSeries, "", BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Elipse Clad 2017", "0", sBasePriceSeries, "", BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Elipse Ultra 2017", "0", sBasePriceSeries, "", BookID)
                End If
            ElseIf bIsSwingingDoorTransom And bIsHalfRound Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Half Circle Wood 2017", "0", sBasePriceSeries, "", BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Half Circle Clad 2017", "0", sBasePriceSeries, "", BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom Standard Half Circle Ultra 2017", "0", sBasePriceSeries, "", BookID)
                End If
            ElseIf bIsOval And Not sModelName = "Match Push Out Profile" Then
                If sSeriesNam = "Heritage Series" Then
                    ' Full ovals use an oval grid per series.
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageFullOvalBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicFullOvalBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" And Not sDimPanelStyle.Contains("Direct Set") Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraFullOvalBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraFullOvalBasePricesDirectSet 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsFullCircleOval And Not sModelName = "Match Push Out Profile" Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageFullCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicFullCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" And Not sDimPanelStyle.Contains("Direct Set") Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraFullCircleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraFullCircleBasePricesDirectSet 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            End If

            ' Direct-set frame types scale the round-top price by a multiplier keyed by frame type
            ' and then round it. Full circles are excluded because their grid has a direct-set
            ' variant of its own.
            If (sDimPanelStyle = "Direct Set" Or sDimPanelStyle = "OGEE Direct Set" Or sDimPanelStyle = "Beveled Direct Set") And Not bIsFullCircleOval And sSeriesNam = "Ultra Series" Then
                dRadiusWidthOgeeDirectSet = DataAccess.LookupPricingAttr("Ultra Radius Direct Set Multiplier 2017", "0", sDimPanelStyle, "", BookID)
                dTotalBasePrice = dTotalBasePrice * dRadiusWidthOgeeDirectSet
                dTotalBasePrice = SharedLibrary.MathHelpers.Round(dTotalBasePrice, 1, 2)
            End If


        End If
        '================================    Multi wide sliding door   =============================
        If bIsSlidingDoor And Not bIsOversized Then

            ' Sliding doors that are not oversized are priced by panel count from the series
            ' grids, and each assignment replaces any earlier total.
            If bIsTwoWide Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageGPDoubleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicGPDoubleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraGPDoubleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsOneWide Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageGPSideliteBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicGPSideliteBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraGPSideliteBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsThreeWide And Not sHinge = "AFA" Then
                ' Three-wide doors without hinge "AFA" use the triple grid.
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageGPTripleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("ClassicGPTripleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraGPTripleBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            ElseIf bIsThreeWide And sHinge = "AFA" Then
                ' Three-wide doors with hinge "AFA" take their price from a custom calculation.
                dTotalBasePrice = CustomValue("ReturnGardenAire3WideBasePrice", oCommon, oWindow)
            ElseIf bIsFourWide Then
                ' Four-wide doors have grids in two series only, so the third keeps its earlier
                ' total.
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("HeritageGPQuadBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingDim("UltraGPQuadBasePrices 2017", "0", oWindow.Width, oWindow.Height, ErrorCode, BookID)
                End If
            End If
        End If
        ' Rectangular door transoms priced by nominal size. Standard round tops, radius shapes and
        ' oversized nominal sizes are handled elsewhere.
        If bIsSwingingDoorTransom And Not bStandardRoundTop And Not bIsSpecialRadius And Not sBasePriceSeries = "Oversized" Then
            ' Two sashes in one frame read their own table per series; every other answer uses the
            ' single-sash tables.
            If sNumSashInTransomFrame = "2 Sash in 1 Frame" Then
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom Base Price 2Sash1Frame - Wood 2017", "0", sBasePriceSeries, "", BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom  Base Prices 2Sash1Frame - Ultra 2017", "0", sBasePriceSeries, "", BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom Base Price 2Sash1Frame - Clad 2017", "0", sBasePriceSeries, "", BookID)
                End If
            Else
                If sSeriesNam = "Heritage Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Tramsom Base Price - Wood 2017", "0", sBasePriceSeries, "", BookID)
                ElseIf sSeriesNam = "Ultra Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom Base Prices - Ultra 2017", "0", sBasePriceSeries, "", BookID)
                ElseIf sSeriesNam = "Classic Series" Then
                    dTotalBasePrice = DataAccess.LookupPricingAttr("XD Transom Base Price -Clad 2017", "0", sBasePriceSeries, "", BookID)
                End If
            End If
        End If
        ' Oversized two-sash door transoms replace any earlier price with a custom calculation.
        If sNumSashInTransomFrame = "2 Sash in 1 Frame" And sBasePriceSeries = "Oversized" And bIsSwingingDoorTransom = True Then
            dTotalBasePrice = CustomValue("ReturnOversizedMultiWideTransomPrice", oCommon, oWindow)

        End If

        ' Oversized model units. Contains also admits model answers that only include the word,
        ' such as the match-profile answers, so this block also covers studios, transoms and
        ' radius shapes matched to those models.
        If (sModelName.Contains("Magnum") Or sModelName.Contains("Majesta") Or bIsOWClassic) And sBasePriceSeries = "Oversized" Then
            If (bIsMagnumProduct Or bIsMajestaDH Or bIsOWClassic) And (bIsDoubleHung Or bIsSingleHung) And bIsOversized Then
                ' Picks the perimeter: the box size for oversized hung units and for matched
                ' studios, transoms or radius shapes, and the model sash-kit perimeter for
                ' oversized bIsMagnumProduct sash kits.
                dPerimeter = dSashKitBoxSizePerFt
            ElseIf (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And (bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTransom Or bIsSpecialRadius) Then
                dPerimeter = dSashKitBoxSizePerFt
            ElseIf bIsSashKit And bIsMagnumProduct And sBasePriceSeries = "Oversized" Then
                dPerimeter = dMDHSashKitBoxSizePerFt
            End If
            If (bIsMagnumProduct Or bIsMajestaDH Or bIsOWClassic) And (bIsDoubleHung Or bIsSingleHung) And bIsOversized Then
                ' The area follows the same choice as the perimeter above.
                dSqFt = dWindowSqrFt
            ElseIf (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And (bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTransom Or bIsSpecialRadius) Then
                dSqFt = dWindowSqrFt
            ElseIf bIsSashKit And bIsMagnumProduct And sBasePriceSeries = "Oversized" Then
                dSqFt = dMDHSashKitBoxSizeSqFt
            End If
            ' Every branch reads the same oversized base-charge row by series ID; the conditions
            ' only decide whether it is read. When none matches, dBaseCharge keeps its earlier
            ' value.
            If sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsDoubleHung Then
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", sSeriesID, "", BookID)
            ElseIf sModelName = "Majesta" And sBasePriceSeries = "Oversized" And bIsDoubleHung Then
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", sSeriesID, "", BookID)
            ElseIf sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsSingleHung Then
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", sSeriesID, "", BookID)
            ElseIf sModelName = "Majesta" And sBasePriceSeries = "Oversized" And bIsSingleHung Then
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", sSeriesID, "", BookID)
            ElseIf bIsOversizedClassic Or bIsOversizedMajesta Then
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", sSeriesID, "", BookID)
            ElseIf sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsSashKit Then
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized Base Charge 2017", "0", sSeriesID, "", BookID)
            End If
            If sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsDoubleHung Then
                ' The perimeter rate follows the same cases and the same single row as the base
                ' charge above.
                dPFCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", sSeriesID, "", BookID)
            ElseIf sModelName = "Majesta" And sBasePriceSeries = "Oversized" And bIsDoubleHung Then
                dPFCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", sSeriesID, "", BookID)
            ElseIf sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsSingleHung Then
                dPFCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", sSeriesID, "", BookID)
            ElseIf sModelName = "Majesta" And sBasePriceSeries = "Oversized" And bIsSingleHung Then
                dPFCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", sSeriesID, "", BookID)
            ElseIf bIsOversizedClassic Or bIsOversizedMajesta Then
                dPFCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", sSeriesID, "", BookID)
            ElseIf sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsSashKit Then
                dPFCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized PF Charge 2017", "0", sSeriesID, "", BookID)
            End If
            ' Insulated glass and loose sashes read the insulated square-foot rate; all other
            ' units read the single-glazed rate.
            If bIsInsulatedGlassUnit Or bIsLooseSash Then
                If sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsDoubleHung Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sGrilleType, "", BookID)
                ElseIf sModelName = "Majesta" And sBasePriceSeries = "Oversized" And bIsDoubleHung Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sGrilleType, "", BookID)
                ElseIf sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsSingleHung Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sGrilleType, "", BookID)
                ElseIf sModelName = "Majesta" And sBasePriceSeries = "Oversized" And bIsSingleHung Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sGrilleType, "", BookID)
                ElseIf bIsOversizedClassic Or bIsOversizedMajesta Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sGrilleType, "", BookID)
                ElseIf sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsSashKit Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge INS 2017", "0", sGrilleType, "", BookID)
                End If
            ElseIf Not bIsInsulatedGlassUnit Then
                If sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsDoubleHung Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sGrilleType, "", BookID)
                ElseIf sModelName = "Majesta" And sBasePriceSeries = "Oversized" And bIsDoubleHung Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sGrilleType, "", BookID)
                ElseIf sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsSingleHung Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sGrilleType, "", BookID)
                ElseIf sModelName = "Majesta" And sBasePriceSeries = "Oversized" And bIsSingleHung Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sGrilleType, "", BookID)
                ElseIf bIsOversizedClassic Or bIsOversizedMajesta Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sGrilleType, "", BookID)
                ElseIf sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsSashKit Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum DH Oversized SF Charge SGL 2017", "0", sGrilleType, "", BookID)
                End If
            End If

            If bIsRectangle And bIsDoubleSingleHungStudio And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                ' Matched studios take their own base charge, perimeter rate and square-foot rate
                ' from the studio rows keyed by series ID or pricing lookup answer.
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum Studio Base Charge Rect 2017", "0", sSeriesID, "", BookID)
            ElseIf bIsRectangle And bIsDoubleSingleHungStudio And bRadiusStdWidthDeduct And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum Studio Base Charge Rect 2017", "0", sSeriesID, "", BookID)
            ElseIf bIS_MAJESTA_OR_MAGNUM_PUSHOUT And bIsDoubleSingleHungStudio And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum Studio Base Charge Rect 2017", "0", sSeriesID, "", BookID)
            End If

            If bIsRectangle And bIsDoubleSingleHungStudio And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                dPFCharge = DataAccess.LookupPricingAttr("Magnum Studio PF Charge Rect 2017", "0", sSeriesID, "", BookID)
            ElseIf bIsRectangle And bIsDoubleSingleHungStudio And bRadiusStdWidthDeduct And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                dPFCharge = DataAccess.LookupPricingAttr("Magnum Studio PF Charge Geo 2017", "0", sSeriesID, "", BookID)
            ElseIf bIS_MAJESTA_OR_MAGNUM_PUSHOUT And bIsDoubleSingleHungStudio And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                dPFCharge = DataAccess.LookupPricingAttr("Magnum Studio PF Charge Geo 2017", "0", sSeriesID, "", BookID)
            End If

            ' A nonzero rate is multiplied by the chosen perimeter. For example, a rate of 5 times
            ' a 20-foot perimeter gives 100.
            If Not dPFCharge = 0 Then dPFCharge = dPFCharge * dPerimeter

            If bIsInsulatedGlassUnit Then
                If bIsRectangle And bIsDoubleSingleHungStudio And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft INS 2017", "0", sGrilleType, "", BookID)
                ElseIf bIsRectangle And bIsDoubleSingleHungStudio And bRadiusStdWidthDeduct And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft INS 2017", "0", sGrilleType, "", BookID)
                ElseIf bIS_MAJESTA_OR_MAGNUM_PUSHOUT And bIsDoubleSingleHungStudio And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft INS 2017", "0", sGrilleType, "", BookID)
                End If
            ElseIf Not bIsInsulatedGlassUnit Then
                If bIsRectangle And bIsDoubleSingleHungStudio And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft SGL 2017", "0", sGrilleType, "", BookID)
                ElseIf bIsRectangle And bIsDoubleSingleHungStudio And bRadiusStdWidthDeduct And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft SGL 2017", "0", sGrilleType, "", BookID)
                ElseIf bIS_MAJESTA_OR_MAGNUM_PUSHOUT And bIsDoubleSingleHungStudio And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft SGL 2017", "0", sGrilleType, "", BookID)
                End If
            End If
            ' A nonzero square-foot rate is multiplied by the chosen area, for example 8 times 15
            ' gives 120.
            If Not dSqFtCharge = 0 Then dSqFtCharge = dSqFtCharge * dSqFt
            ' The form charge is assigned, not added, so it becomes the total for matched ellipse,
            ' oval and gothic radius shapes.
            If bIsSpecialRadius And (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") Then
                If bIsEllipse Or bIsOval Or bIsGothic Then
                    dMagnumMajestaFormCharge = DataAccess.LookupPricingAttr("Radius Magnum Form Charge 2017", "0", sGrilleType, "", BookID)
                    dTotalBasePrice = dMagnumMajestaFormCharge
                End If
            End If

            ' The matched radius base charge comes from the TDL table when the grille code set the
            ' gap flag, and it is added to the total.
            If (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And bTDL_Radius_Gap And bIsSpecialRadius Then
                dBaseCharge = DataAccess.LookupPricingAttr("Radius Base Charge - Magnum TDL 2017", "0", sSeriesID, "", BookID)
                dTotalBasePrice = dTotalBasePrice + dBaseCharge
            ElseIf (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And Not bTDL_Radius_Gap And bIsSpecialRadius Then
                dBaseCharge = DataAccess.LookupPricingAttr("Radius Base Charge - Magnum 2017", "0", sSeriesID, "", BookID)
                dTotalBasePrice = dTotalBasePrice + dBaseCharge
            End If

            If (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And Not bTDL_Radius_Gap And bIsSpecialRadius Then
                ' The matched radius perimeter rate is multiplied straight away by the chosen
                ' perimeter.
                dPFCharge = DataAccess.LookupPricingAttr("RadiusPF Magnum 2017", "0", sSeriesID, "", BookID)
                dPFCharge = dPFCharge * dPerimeter

            ElseIf (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And bTDL_Radius_Gap And bIsSpecialRadius Then
                dPFCharge = DataAccess.LookupPricingAttr("RadiusPF Magnum TDL 2017", "0", sSeriesID, "", BookID)
                dPFCharge = dPFCharge * dPerimeter

            End If
            If bIsInsulatedGlassUnit Then
                ' Matched radius glass uses an insulated table with a TDL variant, or a
                ' single-glazed table.
                If (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And Not bTDL_Radius_Gap And bIsSpecialRadius Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Radius SqrFt Magnum INS 2017", "0", sGrilleType, "", BookID)
                    dSqFtCharge = dSqFtCharge * dSqFt
                ElseIf (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And bTDL_Radius_Gap And bIsSpecialRadius Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Radius SqrFt Magnum INS -TDL 2017", "0", sGrilleType, "", BookID)
                    dSqFtCharge = dSqFtCharge * dSqFt

                End If
            ElseIf Not bIsInsulatedGlassUnit Then
                If (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And bIsSpecialRadius Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Radius SqrFt Magnum SGL 2017", "0", sGrilleType, "", BookID)
                    dSqFtCharge = dSqFtCharge * dSqFt
                End If
            End If
            If bIsDoubleSingleHungTransom And bIsRectangle And (sModelName = "Match Majesta Profile" Or sModelName = "Match Magnum Profile") Then
                ' Matched hung transoms read rectangle or geometric base and perimeter rows
                ' depending on the shape flags.
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum Transom Base Charge Rect 2017", "0", sSeriesID, "", BookID)
            ElseIf bIsDoubleSingleHungTransom And bIS_MAJESTA_OR_MAGNUM_PUSHOUT And (sModelName = "Match Majesta Profile" Or sModelName = "Match Magnum Profile") Then
                dBaseCharge = DataAccess.LookupPricingAttr("Magnum Transom Base Charge Geo 2017", "0", sSeriesID, "", BookID)
            End If


            If bIsDoubleSingleHungTransom And bIsRectangle And (sModelName = "Match Majesta Profile" Or sModelName = "Match Magnum Profile") Then
                dPFCharge = DataAccess.LookupPricingAttr("Magnum Transom PF Charge Rect 2017", "0", sSeriesID, "", BookID)
                dPFCharge = dPFCharge * dPerimeter
            ElseIf bIsDoubleSingleHungTransom And bIS_MAJESTA_OR_MAGNUM_PUSHOUT And (sModelName = "Match Majesta Profile" Or sModelName = "Match Magnum Profile") Then
                dPFCharge = DataAccess.LookupPricingAttr("Magnum Transom PF Charge Geo 2017", "0", sSeriesID, "", BookID)
                dPFCharge = dPFCharge * dPerimeter
            End If
            If bIsInsulatedGlassUnit Then
                If (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And bIsDoubleSingleHungTransom And Not bIsSpecialRadius Then
                    ' Matched transoms that are not special radius use the studio-transom
                    ' square-foot rates.
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft INS 2017", "0", sGrilleType, "", BookID)
                    dSqFtCharge = dSqFtCharge * dSqFt
                End If
            ElseIf Not bIsInsulatedGlassUnit Then
                If (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And bIsDoubleSingleHungTransom And Not bIsSpecialRadius Then
                    dSqFtCharge = DataAccess.LookupPricingAttr("Magnum Studio-Transom Sqr Ft SGL 2017", "0", sGrilleType, "", BookID)
                    dSqFtCharge = dSqFtCharge * dSqFt
                End If
            End If
            ' Each listed case sets the total to base plus perimeter charge, discarding what
            ' earlier sections put there. Other units in this block keep their earlier total
            ' unless the form or radius charges above changed it.
            If (sModelName = "Magnum" Or sModelName = "Majesta") And sBasePriceSeries = "Oversized" And bIsDoubleHung Then
                dTotalBasePrice = dBaseCharge + dPFCharge
            ElseIf (sModelName = "Magnum" Or sModelName = "Majesta") And sBasePriceSeries = "Oversized" And bIsSingleHung Then
                dTotalBasePrice = dBaseCharge + dPFCharge
            ElseIf sModelName = "Match Magnum Profile" And bIsDoubleSingleHungStudio Then
                dTotalBasePrice = dBaseCharge + dPFCharge
            ElseIf sModelName = "Match Magnum Profile" And bIsDoubleSingleHungTransom Then
                dTotalBasePrice = dBaseCharge + dPFCharge
            ElseIf (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And bIsSpecialRadius Then
                dTotalBasePrice = dBaseCharge + dPFCharge
            ElseIf bIsOWClassic Or bIsOversizedMajesta Then
                dTotalBasePrice = dBaseCharge + dPFCharge
            ElseIf sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsSashKit Then
                dTotalBasePrice = dBaseCharge + dPFCharge
            ElseIf sModelName = "Match Majesta Profile" And (bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTransom) Then
                dTotalBasePrice = dBaseCharge + dPFCharge
            End If
            ' Square-foot charges are added unless the glass answer contains "Open".
            If Not sGrilleStyle.Contains("Open") Then
                If (sModelName = "Magnum" Or sModelName = "Majesta") And sBasePriceSeries = "Oversized" And bIsDoubleHung Then
                    dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                ElseIf (sModelName = "Magnum" Or sModelName = "Majesta") And sBasePriceSeries = "Oversized" And bIsSingleHung Then
                    dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                ElseIf sModelName = "Match Magnum Profile" And bIsDoubleSingleHungStudio Then
                    dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                ElseIf sModelName = "Match Magnum Profile" And bIsDoubleSingleHungTransom Then
                    dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                ElseIf (sModelName = "Match Magnum Profile" Or sModelName = "Match Majesta Profile") And bIsSpecialRadius Then
                    dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                ElseIf bIsOWClassic Or bIsOversizedMajesta Then
                    dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                ElseIf sModelName = "Magnum" And sBasePriceSeries = "Oversized" And bIsSashKit Then
                    dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                ElseIf sModelName = "Match Majesta Profile" And (bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTransom) Then
                    dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                End If
            End If
            ' And binds tighter than Or, so this matches bIsOversizedClassic, bIsOversizedMajesta,
            ' or bIsMajestaDH together with bIsOversized. Loose sashes skip the multiplier, and
            ' the lookup is keyed by the model answer.
            If bIsOversizedClassic Or bIsOversizedMajesta Or bIsMajestaDH = True And bIsOversized = True Then
                dMDHMagnumMultiplier = 0
                If Not bIsLooseSash Then
                    dMDHMagnumMultiplier = DataAccess.LookupPricingAttr("Magnum OW Classic\Majesta Multiplier 2017", "0", sModelName, "", BookID)
                    dTotalBasePrice = dMDHMagnumMultiplier * dTotalBasePrice
                End If
            End If
            If sModelName = "Match Majesta Profile" Then
                ' The matched model answer scales every studio, transom and radius price in this
                ' block by one multiplier keyed by the pricing lookup answer.
                dStudioMajestaMultiplierRct = DataAccess.LookupPricingAttr("Majesta Studio-Transom-Radius Base Price Mult 2017", "0", sGrilleType, "", BookID)
                dTotalBasePrice = dTotalBasePrice * dStudioMajestaMultiplierRct
            End If

            If sModelName = "Magnum" And bIsSashKit And bIsOversized Then
                ' Oversized sash kits of this model are scaled by their own multiplier.
                dSashKitMagnumMultiplier = DataAccess.LookupPricingAttr("DH Oversized Sash Kit Multiplier - Magnum 2017", "0", sGrilleType, "", BookID)
                dTotalBasePrice = dSashKitMagnumMultiplier * dTotalBasePrice
            End If
            If bIsDoubleHung Or bIsSingleHung Then
                ' Single-glazed hung units of the three model strings subtract a custom-calculated
                ' amount; loose sashes are exempt.
                If sModelName = "Magnum" And sGrilleStyle = "Single Glazed" And Not bIsLooseSash Then
                    dMRDrubberOnlybasepriceRct = CustomValue("ReturnMagnumBasePriceSingleDeduct", oCommon, oWindow)
                    dTotalBasePrice = dTotalBasePrice - dMRDrubberOnlybasepriceRct
                ElseIf (sModelName = "Majesta" Or sModelName = "Old World Classic") And sGrilleStyle = "Single Glazed" And Not bIsLooseSash Then
                    dMRDrubberOnlybasepriceRct = CustomValue("ReturnMagnumBasePriceSingleDeduct", oCommon, oWindow)
                    dTotalBasePrice = dTotalBasePrice - dMRDrubberOnlybasepriceRct
                End If
            End If
        End If

        '================================   Tilt turn calculation    =============================
        If bIsTiltTurn And Not sSeriesNam = "Ultra Series" Then
            ' Clears the perimeter and square-foot charges so amounts left by earlier sections
            ' cannot leak into the tilt-turn sum.
            dPFCharge = 0
            dSqFtCharge = 0

            'tiltturn base
            dBaseCharge = DataAccess.LookupPricingAttr("TiltTurn Base Charge 2017", "0", sGrilleType, "", BookID)
            ' Tilt-turn charges are added to the existing total rather than replacing it.
            dTotalBasePrice = dTotalBasePrice + dBaseCharge

            'TiltTurnPF
            dPerimeter = CSSharedFunctions.CustomValue("CalculateRoughOpeningPerFt4Sides", oCommon, oWindow)
            ' The perimeter rate is keyed by the hinge answer and multiplied by the four-side
            ' rough-opening perimeter.
            dPFCharge = DataAccess.LookupPricingAttr("TiltTurn PF Charge 2017", "0", sHinge, "", BookID)
            dPFCharge = dPFCharge * dPerimeter
            dTotalBasePrice = dTotalBasePrice + dPFCharge

            'tiltturnSqft

            dSqFt = CSSharedFunctions.CustomValue("CalculateRoughOpeningSQFT", oCommon, oWindow)
            ' The rough-opening area is multiplied by the insulated or single-glazed tilt-turn
            ' rate.
            If bIsInsulatedGlassUnit Then
                dSqFtCharge = DataAccess.LookupPricingAttr("TiltTurn SF Charge INS 2017", "0", sGrilleType, "", BookID)
            Else
                dSqFtCharge = DataAccess.LookupPricingAttr("TiltTurn SF Charge SGL 2017", "0", sGrilleType, "", BookID)
            End If
            dSqFtCharge = dSqFtCharge * dSqFt
            dTotalBasePrice = dTotalBasePrice + dSqFtCharge

            ' Finished frames add a subsill charge per foot of box width. For example, 6 per foot
            ' times 3 feet gives 18.
            If sConstruction = "Finished Frame" Then
                dFinishedFrameSubsillperFt = CSSharedFunctions.CustomValue("CalculateBoxSizeWidthPerFt", oCommon, oWindow)
                dFinishedFrameSubsill = DataAccess.LookupPricingAttr("TiltTurn FinishedFrame Subsill 2017", "0", sConstruction, "", BookID)
                dFinishedFrameSubsill = dFinishedFrameSubsill * dFinishedFrameSubsillperFt
                dTotalBasePrice = dFinishedFrameSubsill + dTotalBasePrice
            End If

        End If

        ' Generic oversized section. And binds tighter than Or, so bIsMagnumProduct units enter
        ' only as sash kits, while bIsMajestaDH, bIsOWClassic and special-radius units stay out.
        If bIsOversized And (Not bIsMagnumProduct Or bIsMagnumProduct And bIsSashKit) And Not bIsMajestaDH And Not bIsOWClassic And Not bIsSpecialRadius Then

            ' Resets the formula flags and the French totals before this unit's type is
            ' classified.
            bOGdoorbottomsetandMagnum = False
            bDoorBottomSetandMagnum = False
            bSashKitOversized = False
            bMagnumSashKitOversized = False
            bTripleSliderOversized = False
            bSlidingDoorOversized = False
            dTotalPerimFt = 0
            dTotalSqFt = 0

            ' Decides which oversized units are rebuilt here. Because And binds tighter than Or,
            ' every bow casement qualifies through the bare bIsCasementBow term, and the sash-kit
            ' term needs a complete unit or a loose sash.
            If bIsCasement And Not bIsOversizedCsPricedAsPicture Or bIsFrenchCasement And Not bIsFrenchCSpricedAsCS Or bIsInswingCasement Or bIsInswingFrenchCasement _
            Or bIsAwning Or bIsDoubleSlider Or bIsDoubleHung Or bIsSingleHung Or bIsTripleSlider Or bIsCasementBow Or bIsSlidingDoor _
            Or bIsCasementBay And Not bIsPictureOfCSBay And Not bIsStandardSizeBay And bIsOversized = True _
            Or bIsCasementBow And Not bIsStandardSizeBay And bIsOversized = True _
            Or (bIsDoubleHungBay Or bIsSingleHungBay) And Not bIsStandardSizeBay And bIsOversized = True _
            Or bIsSashKit And (bIsCompleteUnit Or bIsLooseSash) Then

                ' Box-size perimeter and area are the defaults for every formula below.
                dPerimeter = dSashKitBoxSizePerFt
                dSqFt = dBoxSizeSqFt

                ' A French casement is treated as two leaves of half the width. At 60 wide and 72
                ' tall, each leaf has (30 + 72) * 2 / 12 = 17 and 30 * 72 / 144 = 15, so the
                ' totals are 34 and 30.
                If bIsFrenchCasement Then
                    dTotalPerimFt = (oWindow.Width / 2 + oWindow.Height) * 2 / 12
                    dTotalSqFt = oWindow.Width / 2 * oWindow.Height / 144
                    dSqFt = dTotalSqFt * 2
                    dPerimeter = dTotalPerimFt * 2
                End If
                ' Casement-style formula: awnings and casements without special radius or
                ' geometry, every French casement (the two French tests together cover both
                ' cases), and bay or bow casements.
                If bIsAwning And Not bIsSpecialRadius And Not bIsSpecialGeoStat Then
                    bOGdoorbottomsetandMagnum = True
                ElseIf bIsCasement And Not bIsSpecialRadius And Not bIsSpecialGeoStat Then
                    bOGdoorbottomsetandMagnum = True
                ElseIf bIsFrenchCasement And bIsFrenchCSpricedAsCS Then
                    bOGdoorbottomsetandMagnum = True
                ElseIf bIsFrenchCasement And Not bIsFrenchCSpricedAsCS Then
                    bOGdoorbottomsetandMagnum = True
                ElseIf bIsCasementBow Or bIsCasementBay Then
                    bOGdoorbottomsetandMagnum = True
                End If
                ' Hung-style formula: evenly split hung units that are not loose sashes, every
                ' double slider, and evenly split hung bays.
                If bIsDoubleHung And dSashSplit = 0.5 And Not bIsLooseSash Then
                    bDoorBottomSetandMagnum = True
                ElseIf bIsSingleHung And dSashSplit = 0.5 And Not bIsLooseSash Then
                    bDoorBottomSetandMagnum = True
                ElseIf bIsDoubleSlider Then
                    bDoorBottomSetandMagnum = True
                ElseIf (bIsDoubleHungBay Or bIsSingleHungBay) And dSashSplit = 0.5 Then
                    bDoorBottomSetandMagnum = True
                End If
                ' Four model strings take the common oversized sash-kit price, while the model
                ' tested last sets bMagnumSashKitOversized for its own jambliner rate and length.
                If bIsSashKit And sModelName = "Traditional" Then
                    bSashKitOversized = True
                ElseIf bIsSashKit And sModelName = "Sterling" Then
                    bSashKitOversized = True
                ElseIf bIsSashKit And sModelName = "Royal" Then
                    bSashKitOversized = True
                ElseIf bIsSashKit And sModelName = "EP Sterling" Then
                    bSashKitOversized = True
                ElseIf bIsSashKit And sModelName = "Magnum" Then
                    bMagnumSashKitOversized = True
                End If
                If bIsTripleSlider Then
                    bTripleSliderOversized = True
                End If
                If bIsSlidingDoor Then
                    bSlidingDoorOversized = True
                End If

                ' Formula priority: casement-style first, then inswing, hung or slider, sash kit,
                ' triple slider and sliding door. Only the first flag that is set is used.
                If bOGdoorbottomsetandMagnum Then
                    dBaseCharge = DataAccess.LookupPricingAttr("CS-AW Oversized Base Charge 2017", "0", sSeriesID, "", BookID)
                    If bIsFrenchCasement Then
                        ' French casements pay the base charge twice, once per leaf.
                        dBaseCharge = dBaseCharge * 2
                    End If
                    ' The total starts afresh from the base charge, discarding every earlier
                    ' section's price.
                    dTotalBasePrice = dBaseCharge
                    If bIsSpecialGeoVent Then
                        ' A vented special shape adds back the geometric base charge saved in the
                        ' shape section.
                        dTotalBasePrice = dTotalBasePrice + dNoGeoVentPricing
                    End If
                    ' Perimeter and square-foot rates are added only when nonzero, using the box
                    ' or French-leaf figures chosen above.
                    dPFCharge = DataAccess.LookupPricingAttr("CS-AW Oversized PF 2017", "0", sSeriesID, "", BookID)
                    If Not dPFCharge = 0 Then
                        dPFCharge = dPFCharge * dPerimeter
                        dTotalBasePrice = dTotalBasePrice + dPFCharge
                    End If
                    If bIsInsulatedGlassUnit Then
                        dSqFtCharge = DataAccess.LookupPricingAttr("Rect-Geo Square Foot INS Non-Vinyl 2017", "0", sGrilleType, "", BookID)
                    Else
                        dSqFtCharge = DataAccess.LookupPricingAttr("Rect-Geo Square Foot SGL Non-Vinyl 2017", "0", sGrilleType, "", BookID)
                    End If
                    If Not dSqFtCharge = 0 Then
                        dSqFtCharge = dSqFtCharge * dSqFt
                        dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                    End If
                    If bIsFrenchCasement Then
                        ' The French multiplier is keyed by the pricing lookup answer. For
                        ' example, a total of 700 times 1.2 gives 840.
                        dDeduct = DataAccess.LookupPricingAttr("French CS Oversized Multiplier 2017", "0", sGrilleType, "", BookID)
                        dTotalBasePrice = dTotalBasePrice * dDeduct
                    End If
                ElseIf bIsInswingCasement Or bIsInswingFrenchCasement Then
                    ' Oversized inswings take their whole price from the custom inswing
                    ' calculation.
                    dTotalBasePrice = CustomValue("ReturnOversizedInswingCSBasePrice", oCommon, oWindow)
                    If bIsFrenchCasement And bIsFrenchCSpricedAsCS Then
                        dDeduct = DataAccess.LookupPricingAttr("French CS Oversized Multiplier 2017", "0", sGrilleType, "", BookID)
                        dTotalBasePrice = dTotalBasePrice * dDeduct
                    End If
                ElseIf bDoorBottomSetandMagnum Then
                    ' Hung units and double sliders use the hung base charge and the shared hung,
                    ' slider and triple-slider rates.
                    dBaseCharge = DataAccess.LookupPricingAttr("DH-SH-SL Oversized Base Charge 2017", "0", sSeriesID, "", BookID)
                    dTotalBasePrice = dBaseCharge
                    dPFCharge = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized PF Charge 2017", "0", sSeriesID, "", BookID)
                    If Not dPFCharge = 0 Then
                        dPFCharge = dPFCharge * dPerimeter
                        dTotalBasePrice = dTotalBasePrice + dPFCharge
                    End If
                    If bIsInsulatedGlassUnit Then
                        dSqFtCharge = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge INS 2017", "0", sGrilleType, "", BookID)
                    Else
                        dSqFtCharge = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge SGL 2017", "0", sGrilleType, "", BookID)
                    End If
                    If Not dSqFtCharge = 0 Then
                        dSqFtCharge = dSqFtCharge * dSqFt
                        dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                    End If
                ElseIf bSashKitOversized Or bMagnumSashKitOversized Or (bIsDoubleHung Or bIsSingleHung) And bIsLooseSash Then
                    ' Common sash kits and loose sashes outside the bMagnumSashKitOversized model
                    ' start from a custom oversized price; a sash kit of that model starts from
                    ' the earlier total.
                    If Not (sModelName = "Magnum") And (bSashKitOversized Or bIsLooseSash) Then
                        dBaseCharge = CustomValue("ReturnOversizedSashKitPrice", oCommon, oWindow)
                        dTotalBasePrice = dBaseCharge
                    End If
                    ' The jambliner length defaults to the box-height figure. Non-kit units and
                    ' loose sashes of that model use (height - 2.4375) / 12 instead, so a height
                    ' of 74.4375 gives 6.
                    dPerimeter = dSashKitBoxSizeHeightPerFt
                    If Not bMagnumSashKitOversized And Not bIsSashKit Or sModelName = "Magnum" And bIsLooseSash And Not bMagnumSashKitOversized Then
                        dPerimeter = (oWindow.Height - 2.4375) / 12
                    End If
                    ' A jambliner answer of "No", "No Jambliner" or empty reads no jambliner rate.
                    If (bSashKitOversized Or bIsLooseSash) And (Not sJambliner = "No" And Not sJambliner = "No Jambliner" And Not sJambliner = "") And Not (sModelName = "Magnum") Then
                        dPFCharge = DataAccess.LookupPricingAttr("DH Sash Kit Oversized Jambliner 2017", "0", sBasePriceSeries, "", BookID)
                    ElseIf bMagnumSashKitOversized Then
                        dPFCharge = DataAccess.LookupPricingAttr("Magnum DH Sash Kit Oversized Jambliner 2017", "0", sBasePriceSeries, "", BookID)
                    End If
                    ' The jambliner charge uses whatever dPFCharge holds, so when neither rate
                    ' above is read it reuses the value left by an earlier section.
                    dJamblinerCharge = dPFCharge * dPerimeter
                    dTotalBasePrice = dTotalBasePrice + dJamblinerCharge
                ElseIf bTripleSliderOversized Then
                    ' Triple sliders use their own base charge but share the hung and slider
                    ' perimeter and square-foot rates.
                    dBaseCharge = DataAccess.LookupPricingAttr("TSL Oversized Base Charge 2017", "0", sSeriesID, "", BookID)
                    dTotalBasePrice = dBaseCharge
                    dPFCharge = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized PF Charge 2017", "0", sSeriesID, "", BookID)
                    If Not dPFCharge = 0 Then
                        dPFCharge = dPFCharge * dPerimeter
                        dTotalBasePrice = dTotalBasePrice + dPFCharge
                    End If
                    If bIsInsulatedGlassUnit Then
                        dSqFtCharge = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge INS 2017", "0", sGrilleType, "", BookID)
                    Else
                        dSqFtCharge = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge SGL 2017", "0", sGrilleType, "", BookID)
                    End If
                    If Not dSqFtCharge = 0 Then
                        dSqFtCharge = dSqFtCharge * dSqFt
                        dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                    End If
                ElseIf bSlidingDoorOversized Then
                    ' Doors without hinge "AFA" are built from charges; "AFA" doors take the
                    ' custom three-wide price.
                    If Not sHinge = "AFA" Then
                        ' The base charge is read by panel count only for complete units.
                        ' Otherwise dBaseCharge keeps its earlier value and still becomes the
                        ' total.
                        If bIsOneWide And bIsCompleteUnit Then
                            dBaseCharge = DataAccess.LookupPricingAttr("GA Oversized Base Charge-1 wide 2017", "0", sSeriesID, "", BookID)
                        ElseIf bIsTwoWide And bIsCompleteUnit Then
                            dBaseCharge = DataAccess.LookupPricingAttr("GA Oversized Base Charge-2 wide 2017", "0", sSeriesID, "", BookID)
                        ElseIf bIsThreeWide And bIsCompleteUnit Then
                            dBaseCharge = DataAccess.LookupPricingAttr("GA Oversized Base Charge-3 wide 2017", "0", sSeriesID, "", BookID)
                        ElseIf bIsFourWide And bIsCompleteUnit Then
                            dBaseCharge = DataAccess.LookupPricingAttr("GA Oversized Base Charge-4 wide 2017", "0", sSeriesID, "", BookID)
                        End If
                        dTotalBasePrice = dBaseCharge
                        ' Only loose frames and complete units pay the perimeter charge.
                        If bIsLooseFrame Or bIsCompleteUnit Then
                            dPerimeter = dSashKitBoxSizePerFt
                            If bIsThreeWide Then
                                ' Three-wide doors sum a one-third panel outline and a two-thirds
                                ' panel outline. At 90 wide and 80 tall this is 110 * 2 / 12 + 140
                                ' * 2 / 12, about 18.33 + 23.33 = 41.67.
                                dPerimeter = (oWindow.Width / 3 + oWindow.Height) * 2 / 12
                                dPerimeter = dPerimeter + (oWindow.Width / 3 * 2 + oWindow.Height) * 2 / 12
                            End If
                            dPFCharge = DataAccess.LookupPricingAttr("GA Oversized PF Charge 2017", "0", sSeriesID, "", BookID)
                            If Not dPFCharge = 0 Then
                                dPFCharge = dPFCharge * dPerimeter
                                dTotalBasePrice = dTotalBasePrice + dPFCharge
                            End If
                        End If
                        If Not bIsLooseFrame Then
                            ' Every unit except a loose frame pays glass by the custom square-foot
                            ' calculation.
                            dSqFtCharge = CustomValue("ReturnOversizedGASquareFootCharge", oCommon, oWindow)
                            ' The square-foot charge is scaled by panel count for complete units
                            ' and for loose sashes with bIsSUAll, so a two-wide charge of 90
                            ' becomes 180.
                            If bIsTwoWide And (bIsCompleteUnit Or bIsLooseSash And bIsSUAll) Then
                                dSqFtCharge = dSqFtCharge * 2
                            ElseIf bIsThreeWide And (bIsCompleteUnit Or bIsLooseSash And bIsSUAll) Then
                                dSqFtCharge = dSqFtCharge * 3
                            ElseIf bIsFourWide And (bIsCompleteUnit Or bIsLooseSash And bIsSUAll) Then
                                dSqFtCharge = dSqFtCharge * 4
                            End If
                            dTotalBasePrice = dTotalBasePrice + dSqFtCharge
                        End If
                    Else
                        dTotalBasePrice = CustomValue("ReturnGardenAire3WideBasePrice", oCommon, oWindow)
                    End If
                End If
            End If
        End If

        ' Tilt-turn units, units whose model answer contains the word tested here, and oversized
        ' sliding doors are rounded with 1 as the second argument; everything else uses 0.05.
        If bIsTiltTurn Or sModelName.Contains("Majesta") Then
            dTotalBasePrice = SharedLibrary.MathHelpers.Round(dTotalBasePrice, 1, 2)
        ElseIf bIsSlidingDoor And bIsOversized Then
            dTotalBasePrice = SharedLibrary.MathHelpers.Round(dTotalBasePrice, 1, 2)
        Else
            dTotalBasePrice = SharedLibrary.MathHelpers.Round(dTotalBasePrice, 0.05, 2)
        End If

        ' Sets the return value from the rounded total.
        BasePrice = dTotalBasePrice
    End Function
#End Region
End Class
