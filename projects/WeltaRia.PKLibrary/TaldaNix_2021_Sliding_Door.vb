' Computes what it costs to supply only the sash or door panels for one configured window unit in
' the TaldaNix_2021 price book. SashOnlyPrice first reads the unit's question answers and panel
' sub-units, and classifies the product through a run of CC_ flag calls. It then takes a base
' price from CustomValue and passes it through fixed pricing stages in order: sash-only
' multipliers, casement rebuilds, hung-window rebuilds, sliding door panel pricing, geometric and
' radius charges, and late multipliers and add-ons. Every stage reads and may overwrite the one
' local Price and several shared flags, so moving a stage changes results. All table lookups go
' through DataAccess or a window's LookupPricingAttr against the price book found for the unit.
Imports WeltaRia
Imports WeltaRia.Data
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class TaldaNix_2021
    Inherits ParadigmPlus.VSAPKLibrary
    ''' <summary>
    ''' Returns the sash-only price of oWindow. oCommon is passed on to the CustomValue helpers. The
    ''' result is 0 for Vivante units and for non-oversized, loose-frame, sash-set swinging door
    ''' transoms, because both paths leave before SashOnlyPrice is assigned and a VB function then
    ''' returns the default of its Single type.
    ''' </summary>
    Private Function SashOnlyPrice(oCommon As VSACommon,
                                    oWindow As Window) As Single
        Dim ReturnCode As PricingReturnCodes
        ' Product flags, filled from the CC_ calls below. Several are later forced to True by size
        ' rules, which sends the unit into other pricing stages, such as the geometric block near
        ' the end.
        Dim IsCsmtProfileDoorTransom, IsAwning, IsCasement, IsCasementAwningPicture, IsCasementAwningTransom As Boolean
        Dim IsCasementBay, IsCasementBow, IsCasementTransomPicture, IsSashSplit, IsCustomSizeUnit As Boolean
        Dim IsDoubleHung, IsDoubleHungBay, IsDoubleSingleHungStudio, IsDoubleSingleHungTransom As Boolean
        Dim IsDoubleSlider, IsDoubleSliding, IsExteriorDoor, IsFieldService, IsFoldingDoorOrWindow As Boolean
        Dim IsFourWide, IsFrenchCasement, IsOval, IsGeometric, IsInsulated, IsInswingCasement As Boolean
        Dim IsTwoToOneTransom, IsInswingFrenchCasement, IsInteriorDoor, IsLooseFrame, IsLooseSash As Boolean
        Dim IsMagnumProduct, IsMajestaDH, IsOneWide, IsOversized, IsOversizedCsPricedAsPicture As Boolean
        Dim IsOWClassic, IsPictureOfCSBay, IsPocketWindow, IsQuadSliding, IsRadiusHead, IsSashKit As Boolean
        Dim IsSingleHung, IsSingleHungBay, IsSingleSliding, IsSlidingDoor, IsSlidingDoorTransom As Boolean
        Dim IsSpecialGeo, IsSpecialGeoStat, IsSpecialGeoVent, IsSpecialRadius, IsStandardRoundTop As Boolean
        Dim IsStudioOfDHSHBay, IsSUAll, IsSUBottom, IsSUCenter, IsSULeft, IsSULeftCenter As Boolean
        Dim IsSURight, IsSURightCenter, IsSUTop, IsSwingingDoorTransom, IsThreeWide, IsTiltTurn As Boolean
        Dim IsTripleSlider, IsTripleSliding, IsTwoWide, IsGeometricUnit, IsVistaLuxe, IsVistaLuxeDirectSet As Boolean
        Dim IsVivante, IsMultiWideCasementPricing, IsVistaLuxeStops, GREQuarterGrilleInd As Boolean
        Dim UseFormulaBasedPricing, IsSashOnlyPricing As Boolean
        Dim BoxSizePerLnFt As Single
        Dim SubUnits As WindowList
        Dim Pricelist As Integer
        Dim CurrentUnit As Window = oWindow
        ' Sash sizes come from the first two panel sub-units. The /144 and /12 conversions below
        ' treat all sizes as inches and give square and linear feet.
        Dim BaseCharge, SashCharge, DHSashBottomHgt, DHSashBottomWdth, DHSashTopHgt, DHSashTopWdth As Single
        Dim TopSectionHeight, SBL1, SashOnlyMultiplier, cBoxSizePerLnFt, RadiusPlusfin As Single
        Dim SashOSMHeight, LnFt, SqFt, SashOSMWidth, RadiusBoxSizeCharge As Single
        Dim CalculateSQFootBoxsizeBtmSash, CalculateSQFootBoxsizeTopSash, cBoxSizeSqFt, BoxSizeSqFt As Single
        Dim LowerSash, VLStopsCharge, MullCharge As Single
        Dim ApplyHardware, BottomCasings, FrameType, SashGlass, GlassString, JamblinerHeadTrackSpecified As String
        Dim Hinging, Jambliner, PricingModel, NominalSize, TSFramedNoOfSashes, PanelStyle, FrameDepth As String
        Dim SashOnlyProdMfgAnswer, SashMaterial, BottomSashSplit, PricingSeries, PricingSeriesID As String
        Dim PricingTable, Casings, JamblinerSillTrackSpecified As String
        ' Running price. Each stage below reads it, replaces it or scales it, and the last value
        ' is returned.
        Dim Price As Single = 0.0F

        Dim TSPrice, PCNFLPrice, OP4W, PC4W, OP4WHt As Single
        Dim OP4WBaseCharge As Object
        Dim OP4WLnFt, OP4WPFCharge, OP4WSqFtCharge, OP4WSqFt, OP4WBasePrice As Single
        Dim OversizeJamblinerPrice, OCSBL, ORSize As Single
        Dim LookUpVintage As String
        Dim ProductID As Object
        Dim OP1WH, OP1WL, OpeningHeight, OpeningWidth, SqFrameFeet As Single
        Dim BoxSize As Object
        Dim SqFrameFeetBtm As Single
        Dim BoxSizeBtm As Object
        Dim ThicknessKey, ColumnKey, SeriesKey As String
        Dim OperatingAddon, OperatingCount As Single
        Dim SavedNominalSize, OriginalLookupKey, PanelLookupKey, LookupColumn, ViewportKey As String
        Dim OversizedGASquareFootCharge As Single
        Dim GeoProductID As Object
        Dim XLAdd, XLMultiplier As Single
        Dim SlidingProduct, SlidingColumn, SlidingRow As String
        Dim VintageVL As String
        Dim VLStopsRate As Object
        Dim VLPerimeter As Single
        Dim VLStopsTable, VLStopsColumn As String

        ' Charges that the geometric and hung-window stages add together start at zero, so a stage
        ' that never sets one adds nothing to the sum.
        MullCharge = 0.0F
        SashOnlyMultiplier = 0.0F
        SashCharge = 0.0F
        RadiusPlusfin = 0.0F
        RadiusBoxSizeCharge = 0.0F
        LowerSash = 0.0F
        BaseCharge = 0.0F
        VLStopsCharge = 0.0F

        ' The unit's own height, kept before any rework, is the height argument of every track
        ' (SBL1) lookup further down.
        TopSectionHeight = oWindow.Height

        ' Walks up ParentWindow links to the outermost unit. That root unit, not oWindow, supplies
        ' the grille setting and the sliding door and sliding window multiplier lookups.
        While Not CurrentUnit.ParentWindow Is Nothing
            CurrentUnit = CurrentUnit.ParentWindow
        End While

        ' Price book ID from the unit's library object. Every lookup in this function passes it,
        ' so all charges come from the same book.
        Pricelist = GetPriceBookID(oWindow.LibraryObject)

        ' NominalSize can later be overwritten with "Oversized" by the casing size checks. Hinging
        ' codes such as "AF", "FA", "AFA" and "S" later choose operating counts and
        ' stationary-unit charges.
        NominalSize = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")
        Hinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        SashOnlyProdMfgAnswer = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        PricingModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        SashGlass = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
        SashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        FrameDepth = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        FrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
        Jambliner = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Jambliner", True, "")
        JamblinerSillTrackSpecified = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Jambliner", True, "")
        JamblinerHeadTrackSpecified = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Head and Sill Track", True, "")
        ApplyHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Apply Hardware", True, "")
        PanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
        TSFramedNoOfSashes = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash in Transom Frame", True, "")

        ' PricingTable stays "-" unless the double-slider branch sets it to "SL". It is the table
        ' used by every SBL1 track lookup, including those in the double/single-hung stage.
        PricingTable = "-"
        PricingSeries = oWindow.SeriesName
        PricingSeriesID = CStr(oWindow.SeriesID)

        ' Vivante units leave here with a price of 0, before any flag or lookup work.
        IsVivante = CC_IsVivante(oWindow)

        'The following will disable VI/UI prototypes.
        If IsVivante = True Then
            Exit Function
        End If

        GlassString = ""

        ' Each flag comes from its own CC_ call on oWindow. IsTwoToOneTransom and
        ' IsSashOnlyPricing start False and are set only by the code below.
        IsCasement = CC_IsCasement(oWindow)
        IsAwning = CC_IsAwning(oWindow)
        IsFrenchCasement = CC_IsFrenchCasement(oWindow)
        IsCasementAwningPicture = CC_IsCasementAwningPicture(oWindow)
        IsCasementAwningTransom = CC_IsCasementAwningTransom(oWindow)
        IsInswingCasement = CC_IsInswingCasement(oWindow)
        IsInswingFrenchCasement = CC_IsInswingFrenchCasement(oWindow)
        IsCasementTransomPicture = CC_IsCasementTransomPicture(oWindow)
        IsTwoToOneTransom = False
        IsSashKit = CC_IsSashKit(oWindow)
        IsDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(oWindow)
        IsDoubleHung = CC_IsDoubleHung(oWindow)
        IsSingleHung = CC_IsSingleHung(oWindow)
        IsPocketWindow = CC_IsPocketWindow(oWindow)
        IsDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(oWindow)
        IsDoubleSlider = CC_IsDoubleSlider(oWindow)
        IsTripleSlider = CC_IsTripleSlider(oWindow)
        IsMajestaDH = CC_IsMajestaDH(oWindow)
        IsMagnumProduct = CC_IsMagnumProduct(oWindow)
        IsOWClassic = CC_IsOWClassic(oWindow)
        IsSingleSliding = CC_IsSingleSliding(oWindow)
        IsDoubleSliding = CC_IsDoubleSliding(oWindow)
        IsTripleSliding = CC_IsTripleSliding(oWindow)
        IsQuadSliding = CC_IsQuadSliding(oWindow)
        IsTiltTurn = CC_IsTiltTurn(oWindow)
        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(oWindow)
        IsInteriorDoor = CC_IsInteriorDoor(oWindow)
        IsExteriorDoor = CC_IsExteriorDoor(oWindow)
        IsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow)
        IsSlidingDoor = CC_IsSlidingDoor(oWindow)
        IsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow)
        IsCasementBay = CC_IsCasementBay(oWindow)
        IsCasementBow = CC_IsCasementBow(oWindow)
        IsDoubleHungBay = CC_IsDoubleHungBay(oWindow)
        IsSingleHungBay = CC_IsSingleHungBay(oWindow)
        IsStudioOfDHSHBay = CC_IsStudioOfDHSHBay(oWindow)
        IsMultiWideCasementPricing = CC_MultiWideCasementPricing(oWindow)
        IsPictureOfCSBay = CC_IsPictureOfCSBay(oWindow)
        IsStandardRoundTop = CC_IsStandardRoundTop(oWindow)
        IsSpecialRadius = CC_IsSpecialRadius(oWindow)
        IsSpecialGeoStat = CC_IsSpecialGeoStat(oWindow)
        IsSpecialGeoVent = CC_IsSpecialGeoVent(oWindow)
        IsSpecialGeo = CC_IsSpecialGeo(oWindow)
        IsOversized = CC_IsOversized(oWindow)
        IsInsulated = CC_InsulatedGlassUnit(oWindow)
        IsOneWide = CC_IsOneWide(oWindow)
        IsTwoWide = CC_IsTwoWide(oWindow)
        IsThreeWide = CC_IsThreeWide(oWindow)
        IsFourWide = CC_IsFourWide(oWindow)
        IsRadiusHead = CC_IsRadiusHead(oWindow)
        IsCustomSizeUnit = CC_IsCustomSizeUnit(oWindow)
        IsVistaLuxe = CC_IsVistaLuxe(oWindow)
        UseFormulaBasedPricing = CC_UseFormulaBasedPricing(oWindow)
        IsVistaLuxeDirectSet = CC_IsVistaLuxeDirectSet(oWindow)
        IsOversizedCsPricedAsPicture = CC_IsOversizedCsPricedAsPicture(oWindow)
        IsCsmtProfileDoorTransom = CC_CsmtProfileDoorTransom(oWindow)
        IsFieldService = CC_IsFieldService(oWindow)
        IsLooseFrame = CC_IsLooseFrame(oWindow)
        IsLooseSash = CC_IsLooseSash(oWindow)
        IsSUAll = CC_IsSUAll(oWindow)
        IsSUTop = CC_IsSUTop(oWindow)
        IsSUBottom = CC_IsSUBottom(oWindow)
        IsSULeft = CC_IsSULeft(oWindow)
        IsSURight = CC_IsSURight(oWindow)
        IsSUCenter = CC_IsSUCenter(oWindow)
        IsSULeftCenter = CC_IsSULeftCenter(oWindow)
        IsSURightCenter = CC_IsSURightCenter(oWindow)
        IsSashOnlyPricing = False
        IsVistaLuxeStops = False
        IsGeometric = CC_IsGeometric(oWindow)
        IsGeometricUnit = CC_IsGeometric(oWindow)

        'GRG grille logic
        GREQuarterGrilleInd = False
        If CurrentUnit.Grilleapp.GAI = 20 Then
            GREQuarterGrilleInd = "True"
        End If

        ' A "Sash Split" answer starting with Cottage, Reverse or Custom marks the unit as split.
        ' With no such dimension, BottomSashSplit stays empty and IsSashSplit stays False.
        BottomSashSplit = ""
        IsSashSplit = False
        If oWindow.Dimensions("Sash Split") IsNot Nothing Then
            BottomSashSplit = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString()
            If BottomSashSplit.StartsWith("Cottage") Then
                IsSashSplit = True
            ElseIf BottomSashSplit.StartsWith("Reverse") Then
                IsSashSplit = True
            ElseIf BottomSashSplit.StartsWith("Custom") Then
                IsSashSplit = True
            End If
        End If

        SBL1 = 0.0F
        DHSashTopWdth = 0.0F
        DHSashBottomWdth = 0.0F
        DHSashTopHgt = 0.0F
        DHSashBottomHgt = 0.0F

        ' Panel sub-units in list order: the first is read as the top sash and the second as the
        ' bottom sash. Any missing panel leaves its width and height at 0.
        SubUnits = oWindow.SubUnits.GetByType(SubUnitTypes.Panel)
        If SubUnits.Count > 0 Then
            DHSashTopWdth = SubUnits(0).Width
            DHSashTopHgt = SubUnits(0).Height
        End If
        If SubUnits.Count > 1 Then
            DHSashBottomWdth = SubUnits(1).Width
            DHSashBottomHgt = SubUnits(1).Height
        End If

        ' BoxSizePerLnFt is kept apart because it later scales the perimeter charge of special
        ' radius units that are not casement types.
        BoxSizePerLnFt = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", oCommon, oWindow)

        ' Box area adds 4 inches to the width and 3 to the height. For example, a 30 x 40 top sash
        ' gives 34 x 43 / 144 = 10.15 square feet, which the oversized top-sash rate is multiplied
        ' by.
        CalculateSQFootBoxsizeTopSash = (DHSashTopWdth + 4) * (DHSashTopHgt + 3) / 144.0F
        CalculateSQFootBoxsizeBtmSash = (DHSashBottomWdth + 4) * (DHSashBottomHgt + 3) / 144.0F

        cBoxSizePerLnFt = BoxSizePerLnFt

        ' BoxSizeSqFt is the area used for the square foot charge of special radius units that are
        ' not casements.
        BoxSizeSqFt = CSSharedFunctions.CustomValue("CalculateBoxSizeSqFt", oCommon, oWindow)
        cBoxSizeSqFt = BoxSizeSqFt

        ' Sash outside sizes. SqFt and LnFt below are derived from them and drive the geometric
        ' perimeter and area charges.
        SashOSMWidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", Nothing, oWindow)
        SashOSMHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", Nothing, oWindow)
        ' Push Out casements take 1.875 inches off the unit size instead of the shared
        ' calculation. For example, a 36 x 48 unit gives a 34.125 x 46.125 sash.
        If IsCasement = True And CStr(PricingModel) = "Push Out" Then
            SashOSMWidth = oWindow.Width - 1.875
            SashOSMHeight = oWindow.Height - 1.875
        End If

        SqFt = 0.0F
        LnFt = 0.0F
        ' For example, a 30 x 48 sash gives SqFt = 1440 / 144 = 10 and LnFt = (30 + 48) x 2 / 12 =
        ' 13.
        SqFt = SashOSMWidth * SashOSMHeight / 144.0F
        LnFt = (SashOSMWidth + SashOSMHeight) * 2.0F / 12.0F

        ' GlassString is the row key of the oversized hung-sash rate lookup, and "SGL" also
        ' triggers the Magnum single-glazed deduction.
        If CStr(SashGlass) = "Single Glazed" Then
            GlassString = "SGL"
        Else
            GlassString = "HK"
        End If

        ' An oversized, loose-frame, sash-set swinging door transom is forced into geometric
        ' pricing. The same unit in any other nominal size skips all pricing and returns 0.
        If IsSwingingDoorTransom = True And CStr(FrameType) = "Sash Set" And IsLooseFrame = True _
            And CStr(NominalSize) = "Oversized" Then
            IsSpecialGeo = True
        End If

        If IsSwingingDoorTransom = True And CStr(FrameType) = "Sash Set" And IsLooseFrame = True _
            And CStr(NominalSize) <> "Oversized" Then
            GoTo SkipRest
        End If

        ' An oval standard round top is priced as a special radius. This keeps it out of the
        ' standard radius multiplier and lets the geometric/radius stage price it.
        IsOval = CC_IsOval(oWindow)
        If IsStandardRoundTop = True And IsOval = True Then
            IsSpecialRadius = True
            IsStandardRoundTop = False
        End If

        ' Base price. Every later multiplier applies to this value unless a stage replaces it.
        If UseFormulaBasedPricing = False Then
            'base lookup charge for basic sash styles
            Price = CustomValue("ReturnBasePrice", oCommon, oWindow)
        Else
            Price = CustomValue("ReturnBasePriceByFormula", oCommon, oWindow)
        End If

        ' VistaLuxe units take their own base price, except the sliding types, which keep the
        ' earlier base for the sliding window multiplier near the end.
        If IsVistaLuxe = True And Not (IsSingleSliding Or IsDoubleSliding Or IsTripleSliding Or IsQuadSliding) Then
            Price = CustomValue("ReturnVistaLuxeBasePrice", oCommon, oWindow)
        End If

        ' A loose-sash hung studio whose top sash is under 44.5 inches wide or 41.25 inches high
        ' is priced as a stationary special geometric. A radius-head unit is only marked
        ' oversized. Magnum and Majesta-profile units are left alone.
        If IsLooseSash = True Then
            If IsDoubleSingleHungStudio = True And (DHSashTopWdth < 44.5 Or DHSashTopHgt < 41.25) _
                And IsMagnumProduct = False And CStr(PricingModel) <> "Match Majesta Profile" Then
                If IsRadiusHead = False Then
                    IsSpecialGeo = True
                    IsSpecialGeoStat = True
                    IsOversized = True
                ElseIf IsRadiusHead = True Then
                    IsOversized = True
                End If
            End If

            ' Oversized loose-sash hung studios and transoms without a radius head get the same
            ' special geometric flags. IsSpecialGeoStat then keeps them out of the DHS sash-only
            ' multiplier branch.
            If (IsDoubleSingleHungStudio = True Or IsDoubleSingleHungTransom = True) _
                And CStr(NominalSize) = "Oversized" And IsMagnumProduct = False _
                And CStr(PricingModel) <> "Match Majesta Profile" Then
                If IsRadiusHead = False Then
                    IsSpecialGeo = True
                    IsSpecialGeoStat = True
                    IsOversized = True
                End If
            End If
        End If

        ' Oversized casement picture and transom units are moved to stationary geometric pricing.
        ' This also excludes them from the picture/transom multiplier branch below.
        If (IsCasementAwningPicture = True Or IsCasementAwningTransom) And _
            (CStr(NominalSize) = "Oversized") Then
            IsSpecialGeoStat = True
            IsSpecialGeo = True
        End If

        Casings = ""
        BottomCasings = ""

        If SubUnits.Count > 0 Then
            DHSashTopWdth = SubUnits(0).Width
            DHSashTopHgt = SubUnits(0).Height
        End If
        If SubUnits.Count > 1 Then
            DHSashBottomWdth = SubUnits(1).Width
            DHSashBottomHgt = SubUnits(1).Height
        End If

        ' A top-only sash fits standard casings if it is at most 40 x 36 or at most 36 x 42 (VB
        ' And binds before Or). For example, 34 x 40 passes the second test, but 38 x 40 fails
        ' both, so NominalSize becomes "Oversized" and later stages use their oversized paths.
        If IsSUTop = True Then
            If DHSashTopWdth <= 40 And DHSashTopHgt <= 36 Or DHSashTopWdth <= 36 And DHSashTopHgt <= 42 Then
            Else
                Casings = "Oversized"
                NominalSize = "Oversized"
            End If
        End If

        ' A bottom-only sash is oversized above 40 wide or 42 high, or above 36 wide or 40 high
        ' for pocket windows. For example, a 38 x 30 pocket sash counts as oversized.
        If IsSUBottom = True Then
            If IsPocketWindow = False Then
                If DHSashBottomWdth > 40 Or DHSashBottomHgt > 42 Then
                    BottomCasings = "Oversized"
                    NominalSize = "Oversized"
                End If
            ElseIf DHSashBottomWdth > 36 Or DHSashBottomHgt > 40 Then
                BottomCasings = "Oversized"
                NominalSize = "Oversized"
            End If
        End If

        'sash only multipliers
        If IsAwning Or IsCasement Or IsCasementAwningPicture Or IsCasementAwningTransom Or IsDoubleSlider _
            Or IsTripleSlider Or IsStandardRoundTop Or IsDoubleSingleHungStudio Or IsDoubleSingleHungTransom _
            Or IsStudioOfDHSHBay Or IsMagnumProduct Or IsOWClassic Or IsMajestaDH Or IsCasementBay _
            Or IsInswingCasement Or IsInswingFrenchCasement Or IsFrenchCasement Or IsCsmtProfileDoorTransom _
            Or IsSingleSliding Or IsDoubleSliding Or IsTripleSliding Or IsQuadSliding Then

            ' Only the first matching branch runs, so a unit that fits several product tests takes
            ' the earliest multiplier. Each branch scales Price and sets IsSashOnlyPricing, which
            ' turns on the final rounding to a whole unit.
            If IsStandardRoundTop = True Then
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - Std Radius", "0",
                                                    SashOnlyProdMfgAnswer, "", Pricelist)
                Price = Price * SashOnlyMultiplier
                IsSashOnlyPricing = True

            ElseIf (IsCasementAwningPicture Or IsCasementAwningTransom Or IsPictureOfCSBay _
                Or IsOversizedCsPricedAsPicture Or IsCsmtProfileDoorTransom) And Not IsSpecialGeoStat Then
                ' Picture, transom and profile-door-transom casement types already moved to
                ' stationary geometric pricing don't take this multiplier.
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - Pict\Trans CS 2017", "0",
                                                    SashOnlyProdMfgAnswer, "", Pricelist)
                Price = Price * SashOnlyMultiplier
                IsSashOnlyPricing = True

            ElseIf IsAwning And CStr(NominalSize) = "4-0 (W2-Series)x4-0" Then
                ' An awning of this one nominal size takes the picture/transom multiplier instead
                ' of the venting one.
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - Pict\Trans CS 2017", "0",
                                                SashOnlyProdMfgAnswer, "", Pricelist)
                Price = Price * SashOnlyMultiplier
                IsSashOnlyPricing = True

            ElseIf IsAwning Or IsCasement Or IsCasementBay Then
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - Venting CS 2017", "0",
                                                    SashOnlyProdMfgAnswer, "", Pricelist)
                Price = Price * SashOnlyMultiplier
                IsSashOnlyPricing = True

            ElseIf (IsInswingCasement Or IsInswingFrenchCasement Or IsFrenchCasement) And Not IsTwoToOneTransom Then
                ' French casements replace the looked-up venting multiplier with fixed rates. With
                ' all sash: 0.65 with hardware applied, 0.325 without. With one sash: 0.55 or
                ' 0.275. For example, a base of 1000 for one sash without hardware becomes 275.
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - Venting CS 2017", "0",
                                                SashOnlyProdMfgAnswer, "", Pricelist)

                If IsFrenchCasement = True Then
                    If IsSUAll = True Then
                        If CStr(ApplyHardware) = "Yes" Then
                            SashOnlyMultiplier = 0.65F
                        Else
                            SashOnlyMultiplier = 0.325F
                        End If
                    ElseIf CStr(ApplyHardware) = "Yes" Then
                        SashOnlyMultiplier = 0.55F
                    Else
                        SashOnlyMultiplier = 0.275F
                    End If
                End If

                'apply multiplier
                Price = Price * SashOnlyMultiplier
                IsSashOnlyPricing = True

                ' A single sash of an inswing French pair is half the priced pair.
                If IsInswingFrenchCasement = True And IsSUAll = False Then
                    Price = Price / 2
                End If

            ElseIf IsDoubleSlider = True Then
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - Slider 2017", "0",
                                                SashOnlyProdMfgAnswer, "", Pricelist)
                'apply multiplier
                Price = Price * SashOnlyMultiplier
                IsSashOnlyPricing = True

                ' Replacing only the left or the right sash of a double slider costs half.
                If (IsSULeft = True Or IsSURight = True) And IsSUAll = False Then
                    Price = Price / 2
                End If

                ' VB And binds before Or. Track is charged when head track is "Yes" on a unit that
                ' is not a loose frame, or "No" on a loose frame. The charge is looked up on the
                ' "SL" table by unit width and doubled for all-sash or loose-frame orders.
                If CStr(JamblinerHeadTrackSpecified) = "Yes" And IsLooseFrame = False _
                    Or CStr(JamblinerHeadTrackSpecified) = "No" And IsLooseFrame = True Then

                    PricingTable = "SL"

                    SBL1 = DataAccess.LookupPricingDim(PricingTable, "37", oWindow.Width, 0, ReturnCode, Pricelist)

                    If IsSUAll = True Or IsLooseFrame = True Then
                        SBL1 = SBL1 * 2
                    End If

                    Price = Price + SBL1
                End If

            ElseIf IsTripleSlider = True Then
                ' A triple slider is priced as two parts added at the end: the flankers
                ' (PCNFLPrice) from a hung-window formula price, and the centre (TSPrice) from the
                ' base price. A part that doesn't apply stays 0.
                PCNFLPrice = 0.0F
                TSPrice = 0.0F

                If IsSUCenter = False Then
                    OP4W = 0.0F
                    OP4WHt = 0.0F
                    PC4W = 0.0F

                    ' The derived flanker opening is twice the top sash width plus 6.5 inches wide
                    ' by the unit height. For example, a 30-inch top sash gives 66.5 wide. It is
                    ' used only by the fallback below.
                    OP4WHt = DHSashTopWdth * 2 + 6.5
                    PC4W = oWindow.Height

                    OP4W = CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)

                    ' A formula result of 999999 or more is treated as no price. The flanker is
                    ' then built from oversized tables: a base charge, a per-linear-foot charge
                    ' and a per-square-foot charge chosen by insulated or single glass.
                    If OP4W >= 999999 Then
                        OP4W = 0
                        ' For example, a 66.5 x 48 opening gives 22.17 square feet and (66.5 + 48)
                        ' x 2 / 12 = 19.08 linear feet.
                        OP4WSqFt = OP4WHt * PC4W / 144
                        OP4WLnFt = (OP4WHt + PC4W) * 2 / 12
                        OP4WSqFtCharge = 0

                        OP4WBaseCharge = DataAccess.LookupPricingAttr("DH-SH-SL Oversized Base Charge 2017", "0",
                                                                        PricingSeriesID, "", Pricelist)
                        OP4WBasePrice = CSng(OP4WBaseCharge)

                        OP4WPFCharge = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized PF Charge 2017", "0",
                                                            PricingSeriesID, "", Pricelist)
                        If OP4WPFCharge <> 0 Then
                            OP4WPFCharge = OP4WPFCharge * OP4WLnFt
                            OP4W = OP4WBaseCharge + OP4WPFCharge
                        End If

                        If IsInsulated = True Then
                            OP4WSqFtCharge = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge INS 2017", "0",
                                                            SashOnlyProdMfgAnswer, "", Pricelist)
                        Else
                            OP4WSqFtCharge = DataAccess.LookupPricingAttr("DH-SH-SL-TSL Oversized SF Charge SGL 2017", "0",
                                                            SashOnlyProdMfgAnswer, "", Pricelist)
                        End If

                        If OP4WSqFtCharge <> 0 Then
                            OP4WSqFtCharge = OP4WSqFtCharge * OP4WSqFt
                            OP4W = OP4W + OP4WSqFtCharge
                        End If
                    End If

                    SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - Slider 2017", "0",
                                                SashOnlyProdMfgAnswer, "", Pricelist)
                    PCNFLPrice = OP4W * SashOnlyMultiplier
                    IsSashOnlyPricing = True

                    ' A left-only or right-only order pays for one flanker, half of the flanker
                    ' price.
                    If IsSULeft = True Or IsSURight = True Then
                        PCNFLPrice = PCNFLPrice / 2
                    End If
                End If

                ' The centre sash is charged for centre, all-sash and loose-frame orders.
                If IsSUCenter = True Or IsSUAll = True Or IsLooseFrame = True Then
                    SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - TSL Center 2017", "0",
                                            SashOnlyProdMfgAnswer, "", Pricelist)
                    TSPrice = Price * SashOnlyMultiplier
                    IsSashOnlyPricing = True
                End If

                Price = TSPrice + PCNFLPrice

            ElseIf (IsDoubleSingleHungStudio = True Or IsStudioOfDHSHBay = True) _
                And IsMagnumProduct = False _
                And IsSpecialGeoStat = False Then

                ' Non-Magnum hung studios that were not moved to stationary geometric pricing take
                ' the DHS multiplier. The Magnum versions fall through to the Magnum branch
                ' further down.
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - DHS 2017", "0",
                                                    SashOnlyProdMfgAnswer, "", Pricelist)
                'apply multiplier
                Price = Price * SashOnlyMultiplier
                IsSashOnlyPricing = True

            ElseIf IsDoubleSingleHungTransom = True _
                And IsMagnumProduct = False Then
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - DHT 2017", "0",
                                                    SashOnlyProdMfgAnswer, "", Pricelist)
                'apply multiplier
                Price = Price * SashOnlyMultiplier
                IsSashOnlyPricing = True

            ElseIf (IsDoubleSingleHungStudio = True Or IsStudioOfDHSHBay = True Or IsDoubleSingleHungTransom = True) _
                And IsMagnumProduct = True Then
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier-Magnum DHS 2017", "0",
                                                    SashOnlyProdMfgAnswer, "", Pricelist)
                'apply multiplier
                Price = Price * SashOnlyMultiplier
                IsSashOnlyPricing = True

            ElseIf IsOWClassic = True Then
                ' OW Classic and Majesta DH both use the Magnum sash kit multiplier and halve the
                ' price when only the top or only the bottom sash is ordered.
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Magnum Sash Kit Multiplier 2017", "0",
                                                SashOnlyProdMfgAnswer, "", Pricelist)
                'apply multiplier
                Price = (Price * SashOnlyMultiplier)
                IsSashOnlyPricing = True

                If (IsSUBottom = True Or IsSUTop = True) Then
                    Price = Price / 2
                End If
            ElseIf IsMajestaDH Then
                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Magnum Sash Kit Multiplier 2017", "0",
                                                SashOnlyProdMfgAnswer, "", Pricelist)
                'apply multiplier
                Price = (Price * SashOnlyMultiplier)
                IsSashOnlyPricing = True

                If (IsSUBottom = True Or IsSUTop = True) Then
                    Price = Price / 2
                End If
            ElseIf (IsDoubleHung = True Or IsSingleHung = True Or IsSashKit = True) _
                And IsMagnumProduct = True Then
                ' Magnum sash kits keep the base price unscaled. Plain Magnum double and single
                ' hung units take the sash kit multiplier.
                If IsSashKit = False Then
                    SashOnlyMultiplier = DataAccess.LookupPricingAttr("Magnum Sash Kit Multiplier 2017", "0",
                                                    SashOnlyProdMfgAnswer, "", Pricelist)
                    'apply multiplier
                    Price = (Price * SashOnlyMultiplier)
                End If

                If (IsSUBottom = True Or IsSUTop = True) Then
                    Price = Price / 2
                End If

                'calc DH Sash kit price
                cBoxSizePerLnFt = SashOSMHeight / 12
                If CStr(Jambliner) <> "No" And CStr(Jambliner) <> "No Jambliner" _
                    And CStr(NominalSize) = "Oversized" Then
                    If IsMagnumProduct = True Then
                        RadiusPlusfin = DataAccess.LookupPricingAttr("Magnum DH Sash Kit Oversized Jambliner 2017", "0",
                                        NominalSize, "", Pricelist)
                    End If

                    OversizeJamblinerPrice = RadiusPlusfin * cBoxSizePerLnFt
                    Price = Price + OversizeJamblinerPrice
                End If

                ' Single-glazed Magnum hung units take a deduction from CustomValue off the price.
                If CStr(GlassString) = "SGL" Then
                    RadiusBoxSizeCharge = CustomValue("ReturnMagnumBasePriceSingleDeduct", oCommon, oWindow)
                    Price = Price - RadiusBoxSizeCharge
                End If 'Single Glazed for Magnum DHs
            End If
        End If 'sash only check

        ' The casement rebuild runs for French casements, for units flagged for multi-wide
        ' casement pricing, for oversized casements, and for inswing types when IsTwoToOneTransom
        ' is set. VB And binds before Or in this test.
        If IsFrenchCasement Or (IsInswingCasement Or IsInswingFrenchCasement) And IsTwoToOneTransom _
            Or (IsMultiWideCasementPricing Or IsCasement And CStr(NominalSize) = "Oversized") Then

            ORSize = 0.0F
            OCSBL = 0.0F

            LookUpVintage = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")

            ' Each type adds frame allowances to the top sash size to get the rough opening for
            ' the table lookup. For example, a 24 x 48 non-Ultra casement gives 28.75 x 52.75.
            ' French and Ultra allowances also depend on the Vintage answer.
            If IsFrenchCasement = True And PricingSeries <> "Ultra Series" Then
                If CStr(LookUpVintage) = "Pre-#603" Then
                    ORSize = DHSashTopWdth + 3.875
                    OCSBL = DHSashTopHgt + 4.75
                Else
                    ORSize = DHSashTopWdth + 3.875
                    OCSBL = DHSashTopHgt + 4.84375
                End If
            ElseIf IsFrenchCasement = True And PricingSeries = "Ultra Series" Then
                If CStr(LookUpVintage) = "Pre-#603" Then
                    ORSize = DHSashTopWdth + 3.875
                    OCSBL = DHSashTopHgt + 4.75
                ElseIf CStr(LookUpVintage) = "#106" Or CStr(LookUpVintage) = "#603" Then
                    ORSize = DHSashTopWdth + 3.875
                    OCSBL = DHSashTopHgt + 4.84375
                Else
                    ORSize = DHSashTopWdth + 4.53125
                    OCSBL = DHSashTopHgt + 5.375
                End If
            ElseIf IsInswingCasement Then
                ORSize = DHSashTopWdth + 4.1875
                OCSBL = DHSashTopHgt + 6.875
            ElseIf IsInswingFrenchCasement Then
                ORSize = DHSashTopWdth + 4.1875
                OCSBL = DHSashTopHgt + 6.875
            ElseIf (IsCasement = True Or IsCasementBay = True Or IsCasementBow = True) And PricingSeries <> "Ultra Series" Then
                ORSize = DHSashTopWdth + 4.75
                OCSBL = DHSashTopHgt + 4.75
            ElseIf (IsCasement = True Or IsCasementBay = True Or IsCasementBow = True) And PricingSeries = "Ultra Series" Then
                ORSize = DHSashTopWdth + 5.375
                OCSBL = DHSashTopHgt + 5.375
            End If

            ' Non-oversized casement types, other than awnings and French casements, are re-priced
            ' from the Heritage, Classic or Ultra base table by opening size. The venting
            ' multiplier is then applied to that fresh price.
            If CStr(NominalSize) <> "Oversized" And IsAwning = False And IsFrenchCasement = False Then
                If PricingSeries = "Heritage Series" Then
                    Price = DataAccess.LookupPricingDim("HeritageCSBasePrices1 2017", "0", ORSize, OCSBL, ReturnCode, Pricelist)
                ElseIf PricingSeries = "Classic Series" Then
                    Price = DataAccess.LookupPricingDim("ClassicCSBasePrices1 2017", "0", ORSize, OCSBL, ReturnCode, Pricelist)
                ElseIf PricingSeries = "Ultra Series" Then
                    Price = DataAccess.LookupPricingDim("UltraCSBasePrices1 2017", "0", ORSize, OCSBL, ReturnCode, Pricelist)
                End If

                SashOnlyMultiplier = DataAccess.LookupPricingAttr("Sash Only Multiplier - Venting CS 2017", "0",
                                                SashOnlyProdMfgAnswer, "", Pricelist)

                Price = Price * SashOnlyMultiplier
                IsSashOnlyPricing = True

            ElseIf CStr(NominalSize) = "Oversized" And IsRadiusHead = False And IsVistaLuxe = False Then

                ' The key joins series ID and shape ID with "||". For example, series 12 and shape
                ' 7 give "12||7".
                ProductID = PricingSeriesID & "||" & CStr(oWindow.ShapeID)
                FrameType = "Sash Set"

                BaseCharge = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl - sash only 2017", "0", CStr(ProductID), FrameType, Pricelist)

                RadiusPlusfin = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Sash Only 2017", "0", PricingSeriesID, "", Pricelist)

                If RadiusPlusfin <> 0 Then
                    RadiusPlusfin = RadiusPlusfin * LnFt
                    IsSashOnlyPricing = True
                End If

                If IsLooseFrame = False Then
                    ' VB And binds before Or, so the insulated or single-glazed choice applies to
                    ' the whole group of conditions. A price of 0 from earlier stages also
                    ' qualifies for the area charge.
                    If (IsSpecialGeoStat Or IsCasement Or IsSlidingDoorTransom Or IsSwingingDoorTransom _
                        Or Price = 0) And IsInsulated = True Then
                        RadiusBoxSizeCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", CStr(oWindow.ShapeID), "", Pricelist)
                    ElseIf (IsSpecialGeoStat Or IsCasement Or IsSlidingDoorTransom Or IsSwingingDoorTransom _
                        Or Price = 0) And IsInsulated = False Then
                        RadiusBoxSizeCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", CStr(oWindow.ShapeID), "", Pricelist)
                    End If

                    If RadiusBoxSizeCharge <> 0 Then
                        RadiusBoxSizeCharge = RadiusBoxSizeCharge * SqFt
                        IsSashOnlyPricing = True
                    End If
                End If

                Price = BaseCharge + RadiusPlusfin + RadiusBoxSizeCharge
            End If

            ' An all-sash inswing French order is twice the price computed for one sash.
            If IsInswingFrenchCasement = True And IsSUAll = True Then
                Price = Price * 2
            End If
        End If

        ' VB And binds before Or. The stage runs for non-Magnum, non-OW Classic, non-Majesta,
        ' non-"XL Sterling" double hung, single hung, pocket or sash kit units, or for
        ' double/single-hung bay units that are not a studio of a bay.
        If (IsDoubleHung Or IsSingleHung Or IsPocketWindow Or IsSashKit) And IsMagnumProduct = False _
            And IsOWClassic = False And CStr(PricingModel) <> "XL Sterling" And IsMajestaDH = False _
            Or IsStudioOfDHSHBay = False And (IsDoubleHungBay Or IsSingleHungBay) Then

            ' Only all-sash and loose-frame orders of standard size, or top-only and bottom-only
            ' orders of any size, are re-priced here. Other hung units keep the earlier price.
            If (IsSUAll Or IsLooseFrame) And CStr(NominalSize) <> "Oversized" Or (IsSUTop Or IsSUBottom) Then

                OP1WL = oWindow.Width - 1.5
                OP1WH = oWindow.Height - 2.4375

                ' All-sash orders, and loose-frame bay units, use the full formula price. A loose
                ' frame with sill track adds twice the track lookup, and a jambliner answer
                ' containing "No" subtracts it.
                If IsSUAll Or (IsDoubleHungBay Or IsSingleHungBay) And IsLooseFrame Then
                    SBL1 = DataAccess.LookupPricingDim(PricingTable, "37", 0, TopSectionHeight, ReturnCode, Pricelist)
                    SBL1 = SBL1 * 2

                    OpeningWidth = oWindow.Width
                    OpeningHeight = oWindow.Height

                    If IsSashKit = False Then
                        OpeningWidth = oWindow.Width - 1.5
                        OpeningHeight = oWindow.Height - 2.4375
                    End If

                    Price = CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)

                    If IsLooseFrame And CStr(JamblinerSillTrackSpecified) = "Yes" Then
                        Price = Price + SBL1
                    ElseIf IsLooseFrame And Jambliner.Contains("No") Then
                        Price = Price - SBL1
                    End If

                ElseIf IsSUTop Or IsSUBottom Then
                    If CStr(NominalSize) <> "Oversized" Then
                        Price = 1
                    End If

                    ' A standard-size single sash costs half the formula price. Twice the track
                    ' lookup is added when a Beige or White jambliner or sill track is chosen. A
                    ' field-service order of the top sash alone skips the track charge.
                    If IsSUTop Then
                        If CStr(NominalSize) <> "Oversized" Then
                            Price = CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                            Price = Price / 2

                            If CStr(Jambliner) = "Beige" Or CStr(Jambliner) = "White" _
                                Or CStr(JamblinerSillTrackSpecified) = "Yes" Then
                                If Not (IsFieldService And Not IsSUAll) Then
                                    SBL1 = DataAccess.LookupPricingDim(PricingTable, "37", 0, TopSectionHeight, ReturnCode, Pricelist)
                                    SBL1 = SBL1 * 2
                                    Price = Price + SBL1
                                End If
                            End If
                        ElseIf CStr(NominalSize) = "Oversized" Then
                            ' An oversized top sash is the glass and series rate times the box
                            ' area from the top of the function, rounded to a 0.1 step away from
                            ' zero.
                            RadiusBoxSizeCharge = oWindow.LookupPricingAttr(GlassString, "131", PricingSeries, "-", Pricelist)
                            SashCharge = RadiusBoxSizeCharge * CalculateSQFootBoxsizeTopSash
                            SashCharge = MathHelpers.Round(SashCharge, 0.1, GeneralMath.RoundDirection.AwayFromZero)

                            ' Sterling, EP Sterling and pocket units add half of a lettered
                            ' box-size charge: A up to 13.44 square feet, B up to 15.33, C above.
                            ' For example, 14.0 square feet is B.
                            If CStr(PricingModel) = "Sterling" Or CStr(PricingModel) = "EP Sterling" Or IsPocketWindow = True Then
                                SqFrameFeet = CSSharedFunctions.CustomValue("CalculateSquareFootBoxsizeTopSash", oCommon, oWindow)
                                BoxSize = " "
                                If SqFrameFeet <= 13.44 Then
                                    BoxSize = "A"
                                ElseIf SqFrameFeet <= 15.33 Then
                                    BoxSize = "B"
                                Else
                                    BoxSize = "C"
                                End If
                                LowerSash = oWindow.LookupPricingAttr(CStr(BoxSize), "149", "-", "-", Pricelist)
                                LowerSash = LowerSash / 2
                                Price = SashCharge + LowerSash
                            Else
                                Price = SashCharge
                            End If
                        End If
                    ElseIf IsSUBottom Then
                        ' The bottom sash follows the top-sash rules, using the bottom box area
                        ' and bottom square-foot calculation. The track charge is not skipped for
                        ' field service here.
                        If CStr(NominalSize) <> "Oversized" Then
                            Price = CustomValue("ReturnDHProductBasePriceByFormula", oCommon, oWindow)
                            Price = Price / 2

                            If CStr(Jambliner) = "Beige" Or CStr(Jambliner) = "White" _
                                Or CStr(JamblinerSillTrackSpecified) = "Yes" Then
                                SBL1 = DataAccess.LookupPricingDim(PricingTable, "37", 0, TopSectionHeight, ReturnCode, Pricelist)
                                SBL1 = SBL1 * 2
                                Price = Price + SBL1
                            End If
                        ElseIf CStr(NominalSize) = "Oversized" Then
                            RadiusBoxSizeCharge = oWindow.LookupPricingAttr(GlassString, "131", PricingSeries, "-", Pricelist)
                            SashCharge = RadiusBoxSizeCharge * CalculateSQFootBoxsizeBtmSash
                            SashCharge = MathHelpers.Round(SashCharge, 0.1, GeneralMath.RoundDirection.AwayFromZero)

                            If CStr(PricingModel) = "Sterling" Or CStr(PricingModel) = "EP Sterling" Or IsPocketWindow = True Then
                                SqFrameFeetBtm = CSSharedFunctions.CustomValue("CalculateSquareFootBoxsizeBtmSash", oCommon, oWindow)
                                BoxSizeBtm = " "
                                If SqFrameFeetBtm <= 13.44 Then
                                    BoxSizeBtm = "A"
                                ElseIf SqFrameFeetBtm <= 15.33 Then
                                    BoxSizeBtm = "B"
                                Else
                                    BoxSizeBtm = "C"
                                End If
                                LowerSash = oWindow.LookupPricingAttr(CStr(BoxSizeBtm), "149", "-", "-", Pricelist)
                                LowerSash = LowerSash / 2
                            End If
                            ' LowerSash is set only in the Sterling/pocket branch above. Other
                            ' oversized bottom sashes therefore price at SashCharge alone, with
                            ' LowerSash still 0.
                            Price = SashCharge + LowerSash
                        End If
                    End If
                End If
            End If
        End If

        ' Sliding door panels with a standard panel style are priced from panel-only tables.
        ' Custom panel styles price at 0 in the Else branch, and the geometric stage below
        ' excludes sliding doors, so it never picks them up.
        If IsSlidingDoor And Not PanelStyle.Contains("Custom") Then
            If CStr(NominalSize) <> "Oversized" Then
                ' NominalSize is saved because the panel lookup key temporarily replaces it for
                ' the panel-only price lookup and is then restored.
                PanelLookupKey = NominalSize
                SavedNominalSize = NominalSize
                OriginalLookupKey = PanelLookupKey
                LookupColumn = "-"

                ' A Classic Series three-wide 10-0 door uses the "3wide" column for the panel key.
                ' Viewport models use the "VP" column.
                If PricingSeries = "Classic Series" And IsThreeWide And NominalSize.Contains("10-0") Then
                    LookupColumn = "3wide"
                End If

                ' Four-wide doors map their size through a separate attribute. One-wide doors keep
                ' the nominal size as the key.
                If Not IsFourWide And Not IsOneWide Then
                    If CStr(PricingModel) = "Viewport" Then
                        ViewportKey = "VP"
                        PanelLookupKey = CommonConstants.PK_LookupAttribute(oWindow, "197", NominalSize, ViewportKey, "-")
                    Else
                        PanelLookupKey = CommonConstants.PK_LookupAttribute(oWindow, "197", NominalSize, "-", LookupColumn)
                    End If
                ElseIf IsFourWide Then
                    PanelLookupKey = CommonConstants.PK_LookupAttribute(oWindow, "198", NominalSize, "-", "-")
                End If

                ' Non-AFA doors take a per-panel price from the GA or Viewport panel-only table.
                ' AFA three-wide doors are priced by their own CustomValue routine just below.
                If CStr(Hinging) <> "AFA" Then
                    NominalSize = PanelLookupKey
                    If CStr(PricingModel) <> "Viewport" Then
                        Price = DataAccess.LookupPricingAttr("GA Panel Only Prices 2017", "0", SashMaterial, NominalSize, Pricelist)
                    Else
                        Price = DataAccess.LookupPricingAttr("VP Panel Only Prices 2017", "0", SashMaterial, NominalSize, Pricelist)
                    End If
                    NominalSize = SavedNominalSize
                End If

                ' For all-sash orders the per-panel price is multiplied by the panel count. For
                ' example, a three-wide all-sash order is three times the panel price.
                ' Single-panel orders keep one panel price.
                If IsOneWide Then
                    Price = Price
                ElseIf IsThreeWide And CStr(Hinging) = "AFA" Then
                    Price = CustomValue("ReturnGardenAire3WideBasePrice", oCommon, oWindow)
                ElseIf Not IsSUAll Then
                    Price = Price
                ElseIf IsTwoWide And IsSUAll Then
                    Price = Price * 2
                ElseIf IsThreeWide And IsSUAll Then
                    Price = Price * 3
                ElseIf IsFourWide And IsSUAll Then
                    Price = Price * 4
                Else
                    Price = Price
                End If

                OperatingCount = 0.0F
                OperatingAddon = 0.0F

                If CStr(PricingModel) <> "Viewport" Then
                    OperatingAddon = DataAccess.LookupPricingAttr("GA Panel Only Operating Addon 2017", "0", SashMaterial, PanelLookupKey, Pricelist)
                Else
                    OperatingAddon = DataAccess.LookupPricingAttr("VP Panel Only Operating Addon 2017", "0", SashMaterial, PanelLookupKey, Pricelist)
                End If

                ' The operating add-on is charged once per operating panel in the order. For
                ' example: two-wide AF with the left sash is 1; three-wide AFA all-sash is 2;
                ' four-wide all-sash is 2, and one centre panel is 1.
                If IsTwoWide Then
                    If IsSUAll Then
                        OperatingCount = 1
                    ElseIf CStr(Hinging) = "AF" And IsSULeft Then
                        OperatingCount = 1
                    ElseIf CStr(Hinging) = "FA" And IsSURight Then
                        OperatingCount = 1
                    End If
                ElseIf IsThreeWide Then
                    If IsSUAll And CStr(Hinging) <> "AFA" Then
                        OperatingCount = 1
                    ElseIf IsSUAll And CStr(Hinging) = "AFA" Then
                        OperatingCount = 2
                    ElseIf CStr(Hinging) = "AFA" And (IsSULeft Or IsSURight) Then
                        OperatingCount = 1
                    ElseIf CStr(Hinging) = "AFS" And IsSULeft Then
                        OperatingCount = 1
                    ElseIf CStr(Hinging) = "SAF" And IsSUCenter Then
                        OperatingCount = 1
                    ElseIf CStr(Hinging) = "FAS" And IsSUCenter Then
                        OperatingCount = 1
                    ElseIf CStr(Hinging) = "SFA" And IsSURight Then
                        OperatingCount = 1
                    End If
                ElseIf IsFourWide Then
                    If IsSUAll Then
                        OperatingCount = 2
                    ElseIf IsSURightCenter Or IsSULeftCenter Then
                        OperatingCount = 1
                    End If
                End If

                OperatingAddon = OperatingAddon * OperatingCount
                Price = Price + OperatingAddon

            ElseIf CStr(NominalSize) = "Oversized" And CStr(Hinging) = "AFA" Then
                Price = CustomValue("ReturnGardenAire3WideBasePrice", oCommon, oWindow)
            ElseIf CStr(NominalSize) = "Oversized" Then
                OversizedGASquareFootCharge = CustomValue("ReturnOversizedGASquareFootCharge", oCommon, oWindow)
                Price = OversizedGASquareFootCharge
                If Not IsOneWide Then
                    If IsTwoWide And IsSUAll Then
                        Price = Price * 2
                    ElseIf IsThreeWide And IsSUAll Then
                        Price = Price * 3
                    ElseIf IsFourWide And IsSUAll Then
                        Price = Price * 4
                    End If
                End If
            End If

            SeriesKey = "-"
            ColumnKey = "-"
            ThicknessKey = "-"

            ' The series multiplier key is "VistaLuxeComp" with a 1.75 or 2.25 thickness for
            ' VistaLuxe, otherwise the series name. For other series only a 2 1/4" depth changes
            ' the thickness key from "-".
            If PricingSeries = "VistaLuxe Collection" Then
                SeriesKey = "VistaLuxeComp"
                If CStr(FrameDepth) = "1 3/4""" Then
                    ThicknessKey = "1.75"
                ElseIf CStr(FrameDepth) = "2 1/4""" Then
                    ThicknessKey = "2.25"
                End If
            Else
                SeriesKey = PricingSeries
                If CStr(FrameDepth) = "2 1/4""" Then
                    ThicknessKey = "2.25"
                End If
            End If

            If SeriesKey <> "-" Then
                SashOnlyMultiplier = CurrentUnit.LookupPricingAttr(SeriesKey, "1682", ThicknessKey, ColumnKey, Pricelist)
                ' A multiplier is used only when it lies strictly between 0 and 999. Any other
                ' return leaves the price unscaled and unrounded.
                If SashOnlyMultiplier > 0 And SashOnlyMultiplier < 999 Then
                    Price = Price * SashOnlyMultiplier
                    Price = MathHelpers.Round(Price, 1.0F, GeneralMath.RoundDirection.AwayFromZero)
                End If
            End If

        ElseIf IsSlidingDoor And PanelStyle.Contains("Custom") Then
            Price = 0
        End If

        ' Radius, tilt-turn, special geometric and door transom units, and any non-sliding-door
        ' unit still at 0, are priced as geometric sash. VB And binds before Or, so "Not
        ' IsCsmtProfileDoorTransom" applies only to the sliding door transom test. Standard round
        ' tops and sliding doors never enter.
        If (IsSpecialRadius Or IsTiltTurn Or IsSpecialGeo Or IsSlidingDoorTransom And Not IsCsmtProfileDoorTransom _
            Or IsSwingingDoorTransom Or Price = 0) And Not IsStandardRoundTop And Not IsSlidingDoor Then

            ' A zero price here means no earlier stage priced the unit, so it is treated as
            ' special geometric for the base, perimeter and area choices below.
            If Price = 0 Then
                IsSpecialGeo = True
            End If

            If IsSpecialRadius Then
                BaseCharge = DataAccess.LookupPricingAttr("RadiusBaseCharge - sash only 2017", "0",
                                            PricingSeriesID, CStr(oWindow.Shape), Pricelist)
            ElseIf Price = 0 Or IsSpecialGeo Or IsSlidingDoorTransom Or IsSwingingDoorTransom Or IsTiltTurn Then
                ' Clad Ultra hung studios look up the geometric base charge under series ID "29"
                ' instead of their own.
                If CStr(SashMaterial) = "Clad" And PricingSeries = "Ultra Series" And IsDoubleSingleHungStudio Then
                    PricingSeriesID = "29"
                End If

                GeoProductID = PricingSeriesID & "||" & CStr(oWindow.ShapeID)

                ' Zero-priced, loose-sash, loose-frame and tilt-turn units take the "Sash Set"
                ' base charge column.
                If Price = 0 Or IsLooseSash Or IsLooseFrame Then
                    FrameType = "Sash Set"
                End If
                If IsTiltTurn Then
                    FrameType = "Sash Set"
                End If

                BaseCharge = DataAccess.LookupPricingAttr("GeometricBaseCharge Non-Vinyl - sash only 2017", "0", CStr(GeoProductID), FrameType, Pricelist)
            End If

            ' The first matching branch chooses the perimeter rate table. Radius units use the
            ' radius table, stationary geometrics and transoms use the geometric table, and
            ' oversized or geometric stationary casement and studio types use the casement
            ' geometric table.
            If IsSpecialRadius Then
                RadiusPlusfin = DataAccess.LookupPricingAttr("RadiusPF Non-Vinyl Sash Only 2017", "0",
                                        PricingSeriesID, "", Pricelist)
            ElseIf Not IsAwning And Not IsCasement And IsSpecialGeoStat Then
                RadiusPlusfin = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Sash Only 2017", "0", PricingSeriesID, "", Pricelist)
            ElseIf IsCasementAwningPicture Or IsCasementAwningTransom Or IsDoubleSingleHungTransom Then
                If CStr(NominalSize) = "Oversized" Then
                    RadiusPlusfin = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Sash Only 2017", "0", PricingSeriesID, "", Pricelist)
                End If
            ElseIf IsSlidingDoorTransom Or IsSwingingDoorTransom Or IsTiltTurn Or Price = 0 Then
                RadiusPlusfin = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Sash Only 2017", "0", PricingSeriesID, "", Pricelist)
            ElseIf (IsAwning Or IsCasement) And CStr(Hinging) = "S" And CStr(NominalSize) = "Oversized" Then
                RadiusPlusfin = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Casement Sash Only 2017", "0", PricingSeriesID, "", Pricelist)
            ElseIf (IsDoubleSingleHungStudio Or IsStudioOfDHSHBay) And (CStr(NominalSize) = "Oversized" Or IsSpecialGeo) Then
                RadiusPlusfin = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Casement Sash Only 2017", "0", PricingSeriesID, "", Pricelist)
            ElseIf (IsAwning Or IsCasement) And IsSpecialGeoStat Then
                RadiusPlusfin = DataAccess.LookupPricingAttr("Geometric PF Non-Vinyl Casement Sash Only 2017", "0", PricingSeriesID, "", Pricelist)
            End If

            ' The perimeter rate is multiplied by sash LnFt, except for special radius units that
            ' are not casement types, which use BoxSizePerLnFt. For example, a rate of 5 on a
            ' 13-foot perimeter adds 65.
            If RadiusPlusfin <> 0 Then
                If Not IsSpecialRadius Then
                    RadiusPlusfin = LnFt * RadiusPlusfin
                ElseIf IsSpecialRadius And (IsCasement Or IsCasementAwningPicture Or IsCasementAwningTransom) Then
                    RadiusPlusfin = LnFt * RadiusPlusfin
                Else
                    RadiusPlusfin = BoxSizePerLnFt * RadiusPlusfin
                End If
            End If

            ' The area rate is chosen by radius or geometric shape and by insulated or single
            ' glass. It is multiplied by SqFt, or by BoxSizeSqFt for special radius units that are
            ' not casements.
            If IsSpecialRadius And IsInsulated Then
                RadiusBoxSizeCharge = DataAccess.LookupPricingAttr("Radius SqrFt Non-Vinyl INS 2017", "0",
                                       SashOnlyProdMfgAnswer, "", Pricelist)
            ElseIf IsSpecialRadius And Not IsInsulated Then
                RadiusBoxSizeCharge = DataAccess.LookupPricingAttr("Radius SqrFt Non-Vinyl SGL 2017", "0",
                                       SashOnlyProdMfgAnswer, "", Pricelist)
            ElseIf (IsSpecialGeoStat Or IsSlidingDoorTransom Or IsSwingingDoorTransom Or IsTiltTurn Or Price = 0 _
                Or IsGeometric And IsGeometricUnit) And IsInsulated Then
                RadiusBoxSizeCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", CStr(oWindow.ShapeID), "", Pricelist)
            ElseIf (IsSpecialGeoStat Or IsSlidingDoorTransom Or IsSwingingDoorTransom Or IsTiltTurn Or Price = 0 _
                Or IsGeometric And IsGeometricUnit) And Not IsInsulated Then
                RadiusBoxSizeCharge = DataAccess.LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", CStr(oWindow.ShapeID), "", Pricelist)
            End If

            If RadiusBoxSizeCharge <> 0 And Not IsSlidingDoor Then
                If Not IsSpecialRadius Then
                    RadiusBoxSizeCharge = RadiusBoxSizeCharge * SqFt
                    IsSashOnlyPricing = True
                ElseIf IsSpecialRadius And IsCasement Then
                    RadiusBoxSizeCharge = RadiusBoxSizeCharge * SqFt
                    IsSashOnlyPricing = True
                Else
                    RadiusBoxSizeCharge = RadiusBoxSizeCharge * BoxSizeSqFt
                    IsSashOnlyPricing = True
                End If
            End If

            ' A loose frame with a Direct frame type pays only the area charge. All others pay
            ' base + perimeter + area, halved for a single side sash when the transom frame holds
            ' two sash.
            If FrameType.Contains("Direct") And IsLooseFrame Then
                Price = RadiusBoxSizeCharge
            Else
                Price = BaseCharge + RadiusPlusfin + RadiusBoxSizeCharge
                If CStr(TSFramedNoOfSashes) = "2 Sash in 1 Frame" Then
                    If IsSULeft Or IsSURight Then
                        Price = Price / 2
                    End If
                End If
            End If
        End If

        ' Any model containing "XL" with a loose sash or loose frame is multiplied, rounded to a
        ' whole unit, then given a fixed add and rounded again. Loose sash and loose frame use
        ' different multiplier tables.
        If PricingModel.Contains("XL") And (IsLooseSash Or IsLooseFrame) Then
            XLMultiplier = 0.0F
            XLAdd = 0.0F
            If IsLooseSash Then
                XLMultiplier = DataAccess.LookupPricingAttr("DH XL Sterling Sash Mult 2017", "0", SashOnlyProdMfgAnswer, "", Pricelist)
                Price = MathHelpers.Round(Price * XLMultiplier, 1.0F, GeneralMath.RoundDirection.AwayFromZero)
                XLAdd = DataAccess.LookupPricingAttr("DH XL Sterling Frame Sash Add 2017", "0", SashOnlyProdMfgAnswer, "", Pricelist)
                Price = MathHelpers.Round(Price + XLAdd, 1.0F, GeneralMath.RoundDirection.AwayFromZero)
            ElseIf IsLooseFrame Then
                XLMultiplier = DataAccess.LookupPricingAttr("DH XL Sterling Frame Mult 2017", "0", SashOnlyProdMfgAnswer, "", Pricelist)
                Price = MathHelpers.Round(Price * XLMultiplier, 1.0F, GeneralMath.RoundDirection.AwayFromZero)
                XLAdd = DataAccess.LookupPricingAttr("DH XL Sterling Frame Sash Add 2017", "0", SashOnlyProdMfgAnswer, "", Pricelist)
                Price = MathHelpers.Round(Price + XLAdd, 1.0F, GeneralMath.RoundDirection.AwayFromZero)
            End If
        End If

        ' Sliding windows take a final multiplier from the root unit. The row names which sash are
        ' ordered: all, centre, one side, or the flanker row for triple sliders with no side
        ' chosen.
        If IsSingleSliding Or IsDoubleSliding Or IsTripleSliding Or IsQuadSliding Then
            SlidingProduct = "-"
            SlidingColumn = "Multiplier"
            SlidingRow = "-"

            If IsSingleSliding Then
                SlidingProduct = "916 Single Sliding"
                If IsSUAll Then
                    SlidingRow = "Sash Only All Sash"
                Else
                    SlidingRow = "Sash Only One Sash"
                End If
            ElseIf IsDoubleSliding Then
                SlidingProduct = "916 Double Sliding"
                If IsSUAll Then
                    SlidingRow = "Sash Only All Sash"
                Else
                    SlidingRow = "Sash Only One Sash"
                End If
            ElseIf IsTripleSliding Then
                SlidingProduct = "916 Triple Sliding"
                If IsSUAll Then
                    SlidingRow = "Sash Only All Sash"
                ElseIf IsSUCenter Then
                    SlidingRow = "Sash Only Center Sash"
                ElseIf IsSULeft Or IsSURight Then
                    SlidingRow = "Sash Only One Sash"
                Else
                    SlidingRow = "Sash Only Flanker Sash"
                End If
            ElseIf IsQuadSliding Then
                SlidingProduct = "916 Quad Sliding"
                If IsSUAll Then
                    SlidingRow = "Sash Only All Sash"
                Else
                    SlidingRow = "Sash Only One Sash"
                End If
            End If

            If SlidingProduct <> "-" Then
                SashOnlyMultiplier = CurrentUnit.LookupPricingAttr(SlidingRow, "624", SlidingProduct, SlidingColumn, Pricelist)
                ' As with sliding doors, only multipliers strictly between 0 and 999 are applied,
                ' and the scaled price is rounded to a whole unit.
                If SashOnlyMultiplier > 0 And SashOnlyMultiplier < 999 Then
                    Price = Price * SashOnlyMultiplier
                    Price = MathHelpers.Round(Price, 1.0F, GeneralMath.RoundDirection.AwayFromZero)
                End If
            End If
        End If

        ' Stationary (Hinging "S") VistaLuxe casements and awnings of the Pre-#315 or Pre-#614
        ' vintage also need stops, which are charged below.
        If IsVistaLuxe And (IsCasement Or IsAwning) And CStr(Hinging) = "S" Then
            VintageVL = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")
            If CStr(VintageVL) = "Pre-#315" Or CStr(VintageVL) = "Pre-#614" Then
                IsVistaLuxeStops = True
            End If
        End If

        If IsVistaLuxeStops Then
            ' The stops charge is the unit perimeter in feet times the table rate. For example, a
            ' 24 x 36 unit gives (24 + 36) x 2 / 12 = 10 feet.
            VLPerimeter = (oWindow.Width + oWindow.Height) * 2.0F / 12.0F
            VLStopsTable = "VL Stops 1"
            VLStopsColumn = "-"
            VLStopsRate = oWindow.LookupPricingAttr(VLStopsTable, "576", VLStopsColumn, "-", Pricelist)
            VLStopsCharge = VLPerimeter * VLStopsRate
            Price = Price + VLStopsCharge
        End If

        ' Swinging door transoms with a 2 1/4" frame depth take a thickness multiplier and are
        ' rounded to a whole unit.
        If IsSwingingDoorTransom And CStr(FrameDepth) = "2 1/4""" Then
            SashOnlyMultiplier = DataAccess.LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", SashOnlyProdMfgAnswer, "", Pricelist)
            Price = MathHelpers.Round(Price * SashOnlyMultiplier, 1.0F, GeneralMath.RoundDirection.AwayFromZero)
        End If

        ' Prices built by any sash-only multiplier or geometric charge are rounded to a whole unit
        ' away from zero. Other paths return the price as computed.
        If IsSashOnlyPricing Then
            Price = MathHelpers.Round(Price, 1.0F, GeneralMath.RoundDirection.AwayFromZero)
        End If

        SashOnlyPrice = Price
        Exit Function

' Reached only from the swinging door transom check near the top. SashOnlyPrice is never assigned
' on this path, so the function returns 0.
SkipRest:
        Exit Function

    End Function

End Class
