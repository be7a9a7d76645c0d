' Computes the exterior finish price of one window or door unit and returns it as a Single, or 0
' when the unit is an other-shape product. The function reads finish, color, species and unit
' answers, mostly from the top-level ancestor window, and turns them into product-type flags and
' two lookup keys: FinishForSSLogicB for the frame side and FinishForSWLogicB for the sash or
' panel side. It measures lengths in feet from sizes supplied by CustomValue calls. When the unit
' is flagged for exterior pricing, one of several rate branches multiplies those lengths by
' pricing-attribute rates, then applies minimum charges and finish, anodized and color multipliers
' to build two running amounts. Those amounts, a zero mull amount and a fingerjoint sill-nosing
' charge are added and returned, and since every step writes shared locals, later blocks depend on
' what earlier blocks leave behind.
Option Strict Off
Option Explicit On

Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.CommonLibrary.Gelcoat
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports System.Math
Imports WeltaRia.CommonLibrary
Imports WeltaRia.CommonLibrary.ArchUnleashedLib


Partial Public Class Pricing_MM_2021
    Inherits VSAPKLibrary

#Region "Searching"
    ''' <summary>
    ''' Prices one unit. oWindow is the unit being priced and supplies size, model, hinging and
    ''' panel style, while its top-level ancestor supplies most finish and color answers. oCommon is
    ''' only forwarded to CSSharedFunctions.CustomValue for the size lookups. The result is
    ''' ExteriorFinishPriceTotal plus ExteriorFinishPriceSashExtrusions, ExteriorFinishPriceMullExt1
    ''' and dSillNosingFingerjointPrice. When CC_ExtPrice is false, all of these except the
    ''' sill-nosing charge stay 0.
    ''' </summary>
    Private Function ExteriorFinishPrice(ByVal oCommon As VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        ' Holds the root of the ParentWindow chain for oWindow. Most question reads, product flags
        ' and rough-opening sizes come from this root, while nominal size, model, hinging, panel
        ' style, species and the next-largest sizes come from oWindow itself.
        Dim Oe_AlumNonDimWindow As WeltaRia.Window
        Dim ipb As Integer
        Dim ExteriorFinishEqualsExteriorSashFinish As Boolean
        Dim IsExtPrice As Boolean
        Dim IsBowBay As Boolean
        Dim IsCasementProductOverall As Boolean
        Dim IsCasementProduct As Boolean
        Dim IsCasementTypeProduct As Boolean
        Dim IsCompleteUnit As Boolean
        Dim CornerSection As Boolean
        Dim IsCustomSizeUnit As Boolean
        Dim IsDoubleHungStudioSameSizeAsDH As Boolean
        Dim IsDirectSetProduct As Boolean
        Dim IsDoor As Boolean
        Dim IsDoubleHung As Boolean
        Dim IsDoubleHungBay As Boolean
        Dim IsDoubleHungProduct As Boolean
        Dim IsDoubleSingleHungStudio As Boolean
        Dim IsDHSProduct As Boolean
        Dim IsDoubleSlidingProduct As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsFoldingDoorProduct As Boolean
        Dim IsFoldingDoorOrWindowTransomProduct As Boolean
        Dim IsFoldingWindowProduct As Boolean
        Dim IsFourWide As Boolean
        Dim IsFrenchCasement As Boolean
        Dim IsGeometricProduct As Boolean
        Dim IsInswingCasement As Boolean
        Dim IsInswingFrenchCasement As Boolean
        Dim IsUltraOrHeritageSeries As Boolean
        Dim IsLiftAndSlideProduct As Boolean
        Dim IsLooseGlass As Boolean
        Dim IsLooseSash As Boolean
        Dim IsMagnumProduct As Boolean
        Dim IsMajestaProduct As Boolean
        Dim IsMultiSlideSystem As Boolean
        Dim IsNewKDoorUnit As Boolean
        Dim IsOneWide As Boolean
        Dim IsPivotDoor As Boolean
        Dim IsPocketWindow As Boolean
        Dim IsQuadSlidingProduct As Boolean
        Dim IsRadiusHead As Boolean
        Dim IsStandardOrGeoDir As Boolean
        Dim IsStandardPanelStyle As Boolean
        Dim IsSashKit As Boolean
        Dim IsSingleHungProduct As Boolean
        Dim IsSingleHungBay As Boolean
        Dim IsSingleSlidingProduct As Boolean
        Dim IsDoubleSliderProduct As Boolean
        Dim IsSlidingDoorProduct As Boolean
        Dim IsSlidingDoorOrWindowTransomProduct As Boolean
        Dim IsSpecialRadius As Boolean
        Dim IsStdRoundTop As Boolean
        Dim IsSwingingDoorTransomProduct As Boolean
        Dim IsThreeWide As Boolean
        Dim IsTiltTurn As Boolean
        Dim IsTripleSliderProduct As Boolean
        Dim IsTripleSlidingProduct As Boolean
        Dim IsTwoWide As Boolean
        Dim IsVistaLuxeProduct As Boolean
        Dim IsVistaLuxeCasementAwningDirectSet As Boolean
        Dim IsVistaLuxeDirectSet As Boolean
        Dim IsWideSash As Boolean
        Dim IsWindow As Boolean
        Dim ApplyFinishMultiplier As Boolean
        Dim QGpFingerjointSillNo As WeltaRia.QuestionGroup
        Dim QuestionObjectFJPECAS As WeltaRia.Question
        Dim dgrille As WeltaRia.AGrilleApp
        Dim clsSMGWrapping As WeltaRia.AVSAWrapping
        Dim oDoorSubUnits As WeltaRia.WindowList
        Dim oSlidingDoorSubUnits As WeltaRia.WindowList
        ' Both counts stay 0 unless oWindow belongs to a windowset whose layout questions include
        ' the matching entry. The panel-size, door-panel and panel-count multiplications below
        ' rely on dNumberOfPanelWide being set, and the PanelSashW formulas divide by it.
        Dim dNumberOfPanelWide As Single
        Dim dNumberWide As Single
        ' ExteriorFinishPriceTotal and ExteriorFinishPriceSashExtrusions are the two running
        ' amounts that the branches below overwrite or add to. In door branches,
        ' ExteriorFinishPriceSashExtrusions receives frame and rough-opening prices.
        ' ExteriorFinishPriceMullExt1 is only ever set to 0, so it adds nothing to the final sum.
        Dim ExteriorFinishPriceTotal As Single = 0
        Dim ExteriorFinishPriceSashExtrusions As Single = 0
        Dim ExteriorFinishPriceMullExt1 As Single = 0
        ' These three minimum charges are looked up once, keyed by sExteriorFinishType after its
        ' defaults and overrides. Each rate branch compares its result against a different one of
        ' them.
        Dim dExtFinishMinCharge As Single
        Dim MinimumChargeWoDHDsS As Single
        Dim iMinimumChargeStd As Single
        Dim ExteriorFinishPriceCutLength As Single
        Dim dDoorFramePerFt As Single
        Dim dDoorPanelPerFt As Single
        Dim dThreePanelSectionWidth As Single
        Dim dDoorFrameSection1PerFt As Single
        Dim dDoorFrameSection2PerFt As Single
        Dim dDoorWideSectionPerFt As Single
        Dim dDoorNarrowSectionPerFt As Single
        Dim dExtWidthOfBSWithSpokes As Single
        Dim dExtHeightOfBSWithSpokes As Single
        Dim PanelSashW As Single
        Dim PanelSashH As Single
        Dim ExteriorFinishPriceFlatStock As Single
        Dim ExteriorFinishPriceExtrusions As Single
        Dim iExtWidthOfBSWithoutSpokes As Single
        Dim iExtHeightOfBSWithoutSpokes As Single
        Dim ExteriorFinishPriceSashLength As Single
        Dim dRoughOpeningPerFt3Sides As Single
        Dim ExteriorFinishPriceWidthAndDoubleHeight As Single
        Dim dExtWidthOfGSWithSpokes As Single
        Dim dExtHeightOfTopGSWithSpokes As Single
        Dim dExtHeightOfBottomGSWithSpokes As Single
        Dim dNextLargestBSWidth As Single
        Dim dNextLargestBSHeight As Single
        Dim dNextWidth As Single
        Dim dNextHeight As Single
        Dim dRoughOpeningWidth As Single
        Dim dRoughOpeningHeight As Single
        Dim dSashOSMWidth As Single
        Dim dSashOSMHeight As Single
        Dim dRoughOpeningPerFt4Sides As Single
        Dim dOverallSDWidth As Single
        Dim dWidthMull As Single
        Dim dGlassWidth As Single
        Dim dNextLargestGSWidth As Single
        Dim dNextLargestGSTopHeight As Single
        Dim dNextLargestGSBottomHeight As Single
        Dim dFlatStockPerFtCustom As Single
        Dim dFlatStockPerFt4Sides As Single
        Dim ExteriorFinishPricePerimeterFt As Single
        Dim RadExteriorFinishPerFt As Single
        Dim dSmgNextLargestGSWidth As Single
        Dim dSmgNextLargestGSTopHeight As Single
        Dim dSmgNextLargestGSBottomHeight As Single
        ' The sill-nosing fingerjoint charge starts at 0 and is set only when every condition of
        ' the final fingerjoint block holds. It is added whether or not the unit is flagged for
        ' exterior pricing.
        Dim dSillNosingFingerjointPrice As Single
        Dim dOverallBSWidth As Single
        Dim dMullBoxWidth As Single

        '*********************************************************
        'Exterior Finish Pricing
        '*********************************************************
        Oe_AlumNonDimWindow = oWindow
        ' Walks up ParentWindow until it reaches a window with no parent. If oWindow has no
        ' parent, the loop body never runs and the root is oWindow itself.
        Do Until Oe_AlumNonDimWindow.ParentWindow Is Nothing
            Oe_AlumNonDimWindow = Oe_AlumNonDimWindow.ParentWindow
        Loop
        ' Every oWindow.LookupPricingAttr and DataAccess.LookupPricingAttr call below receives
        ' this price book id as its last argument.
        ipb = GetPriceBookID(oWindow.LibraryObject)

        ' Exit Function before any assignment returns the Single default of 0. Other-shape units
        ' therefore get neither a finish price nor a sill-nosing charge.
        If CSSharedFunctions.CC_IsOtherShape(oWindow) Then
            Exit Function
        End If

        'Exterior Finish Type
        Dim sExteriorFinishType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")

        'Nominal Size
        Dim sExteriorNominalSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")

        'Model
        Dim sWindowPanelSerie As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        'Exterior Frame Finish
        Dim sExteriorFrameFinishExtrusion As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")

        'Exterior Sash Finish
        Dim strExtrusionExtSash As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")

        'Exterior Casing Finish
        Dim sExteriorCasingFinishExtrusion As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Casing Finish", True, "")

        'Exterior Head Track Finish
        Dim strExtHeadTrack As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Head Track Finish", True, "")

        'Exterior Sterling Frame Extrusion Finish
        Dim strSterlingFrameExtrusion As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Sterling Frame Extrusion Finish", True, "")

        'Exterior Sterling Sash Extrusion Finish
        Dim strSterlingSashExtrusion As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Sterling Sash Extrusion Finish", True, "")

        'Exterior Color
        Dim ExtColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Color", True, "")

        'Exterior Frame Color
        Dim ExtFrameColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Frame Color", True, "")

        'Exterior Sash Color
        Dim ExtSashColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Sash Color", True, "")

        'Exterior Casing/Accessories Color
        Dim strExtAccessoryColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Casing/Accessories Color", True, "")

        'Exterior Head Track Color
        Dim sExtHeadTrackColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Head Track Color", True, "")
        'Number of Sash in Transom Frame
        Dim SashInTransomFrame As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Unit", "Number of Sash in Transom Frame", True, "")
        'Clad Profile
        Dim CladProfileMast As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Unit", "Clad Profile", True, "")
        'Hinging
        Dim Hinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        ' A fixed "Yes" rather than the Hinging answer. It is the lookup key for the anodized
        ' multiplier table and for the fingerjoint rate attribute "215", so those lookups never
        ' vary with the unit's hinging.
        Dim dDHingeing As String = "Yes"

        ' Read from oWindow, not the root. The door branches compare it to "Full Lite", "8
        ' Panels", "ASL-DS" and the substring "Custom Panel Style".
        Dim StylePanel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")

        ' The door branches test IsWideSash Or (Not IsWideSash And Not IsStandardPanelStyle). That
        ' reduces to IsWideSash Or Not IsStandardPanelStyle, so a unit with regular stiles that is
        ' not also wide takes the attribute "464" panel path and any other unit takes the "465"
        ' path.
        IsStandardPanelStyle = CSSharedFunctions.CC_IsRegularStiles(oWindow)
        IsWideSash = CSSharedFunctions.CC_IsWideStiles(oWindow)

        IsVistaLuxeProduct = CSSharedFunctions.CC_IsVistaLuxe(oWindow)

        'Sash Material
        Dim LPSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")

        'Change Species
        Dim ChangeSpeciesFrame As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Change Species", True, "")

        'Match All Exterior Colors
        Dim MatchAllExtColors As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Match All Exterior Colors", True, "")

        'Frame Type
        Dim FrameType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Unit", "Frame Type", True, "")

        'Sidelite Operation
        Dim SideliteOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Unit", "Sidelite Operation", True, "")

        'Change Frame Species
        Dim sChangeWoodSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Change Frame Species", True, "")
        'Frame Species
        Dim sExteriorWoodSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Frame Species", True, "")
        'Sash Species
        Dim SaashSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Sash Species", True, "")
        'Exterior Casing/Accessories Species
        Dim sExteriorWoodSpeciesAccessory As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Exterior Casing/Accessories Species", True, "")

        ' Every working string starts as "" so that later equality and Contains tests never meet
        ' Nothing.
        Dim sPanelHeightKey As String = ""
        ' Set only for fiberglass sashes in the door block. It is later compared with "SDLT" to
        ' choose between the "Panel Stain" and "SL Panel Stain" prices, and any other value,
        ' including "", takes the "Panel Stain" path.
        Dim sDoorPanelType As String = ""
        Dim strNailingFin As String = ""
        ' Chosen twice, in the door block and again in the anodized-multiplier block, by the same
        ' priority order. It is the key for the attribute "22" color multiplier.
        Dim sAnodizedColor As String = ""
        ' Shared between the sash multiplier block, the frame multiplier block and the head track
        ' block. Each of them writes it before its own lookup.
        Dim sMultiplierFinish As String = ""
        Dim strSlidingWindowStyle As String = ""
        Dim strSlidingWindowDoorStyle As String = ""
        Dim strSlidingDoorStyle As String = ""

        ' The grille object supplies GAI and DisplayName. DisplayName equal to "True Divided
        ' Lites" switches several 70% Fluoropolymer cases to K-Kron2 pricing.
        dgrille = oWindow.Grilleapp
        ' Each layout question is checked for Nothing before its CurrentFloatValue is read, so a
        ' windowset without one of them leaves the matching count at 0.
        If Not oWindow.ParentWindowset Is Nothing Then
            If Not oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                dNumberOfPanelWide = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If

            If Not oWindow.ParentWindowset.LayoutQuestions.Item("Number Wide") Is Nothing Then
                dNumberWide = oWindow.ParentWindowset.LayoutQuestions.Item("Number Wide").CurrentFloatValue
            End If
        End If

        '*******************************************
        IsUltraOrHeritageSeries = False
        ' All of these flags are evaluated on the root window, so a sub-unit is classified by the
        ' product it belongs to, not by its own type.
        IsCasementTypeProduct = CSSharedFunctions.CC_IsCasementTransomPicture(Oe_AlumNonDimWindow)
        IsDirectSetProduct = CSSharedFunctions.CC_IsDirectSet(Oe_AlumNonDimWindow)
        IsStandardOrGeoDir = CSSharedFunctions.CC_IsRectangle(Oe_AlumNonDimWindow)
        IsSlidingDoorOrWindowTransomProduct = CSSharedFunctions.CC_IsSlidingDoorTransom(Oe_AlumNonDimWindow)
        IsSwingingDoorTransomProduct = CSSharedFunctions.CC_IsSwingingDoorTransom(Oe_AlumNonDimWindow)
        IsSashKit = CSSharedFunctions.CC_IsSashKit(Oe_AlumNonDimWindow)
        IsCasementProduct = CSSharedFunctions.CC_IsCasementProduct(Oe_AlumNonDimWindow)
        IsDHSProduct = CSSharedFunctions.CC_IsDoubleSingleHungTransom(Oe_AlumNonDimWindow)
        IsCustomSizeUnit = CSSharedFunctions.CC_IsCustomSizeUnit(Oe_AlumNonDimWindow)
        IsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(Oe_AlumNonDimWindow)
        IsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(Oe_AlumNonDimWindow)
        IsSingleHungProduct = CSSharedFunctions.CC_IsSingleHung(Oe_AlumNonDimWindow)
        IsDoubleSliderProduct = CSSharedFunctions.CC_IsDoubleSlider(Oe_AlumNonDimWindow)
        IsDoubleSingleHungStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(Oe_AlumNonDimWindow)
        IsTripleSliderProduct = CSSharedFunctions.CC_IsTripleSlider(Oe_AlumNonDimWindow)
        IsStdRoundTop = CSSharedFunctions.CC_IsStandardRoundTop(Oe_AlumNonDimWindow)
        IsSpecialRadius = CSSharedFunctions.CC_IsSpecialRadius(Oe_AlumNonDimWindow)
        IsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(Oe_AlumNonDimWindow)
        IsFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(Oe_AlumNonDimWindow)
        IsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(Oe_AlumNonDimWindow)
        IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(Oe_AlumNonDimWindow)
        IsPivotDoor = False
        ' A pivot door that is also CC_IsVistaLuxeAL is left out of the pivot-door pricing paths
        ' and is priced only through whatever other flags it sets.
        If CSSharedFunctions.CC_IsPivotDoor(Oe_AlumNonDimWindow) And Not CSSharedFunctions.CC_IsVistaLuxeAL(Oe_AlumNonDimWindow) Then IsPivotDoor = True
        IsFoldingDoorOrWindowTransomProduct = CSSharedFunctions.CC_IsFoldingDoorOrWindow(Oe_AlumNonDimWindow)
        IsFoldingWindowProduct = CSSharedFunctions.CC_IsFoldingWindow(Oe_AlumNonDimWindow)
        IsFoldingDoorProduct = CSSharedFunctions.CC_IsFoldingDoor(Oe_AlumNonDimWindow)
        IsSlidingDoorProduct = CSSharedFunctions.CC_IsSlidingDoor(Oe_AlumNonDimWindow)
        IsLiftAndSlideProduct = CSSharedFunctions.CC_IsLiftandSlide(Oe_AlumNonDimWindow)
        IsOneWide = CSSharedFunctions.CC_IsOneWide(Oe_AlumNonDimWindow)
        IsTwoWide = CSSharedFunctions.CC_IsTwoWide(Oe_AlumNonDimWindow)
        IsThreeWide = CSSharedFunctions.CC_IsThreeWide(Oe_AlumNonDimWindow)
        IsFourWide = CSSharedFunctions.CC_IsFourWide(Oe_AlumNonDimWindow)
        IsExtPrice = CSSharedFunctions.CC_ExtPrice(Oe_AlumNonDimWindow)
        IsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(Oe_AlumNonDimWindow)
        IsGeometricProduct = CSSharedFunctions.CC_IsGeometric(Oe_AlumNonDimWindow)
        IsCasementProductOverall = CSSharedFunctions.CC_IsCasement(Oe_AlumNonDimWindow)
        IsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(Oe_AlumNonDimWindow)
        IsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(Oe_AlumNonDimWindow)
        ' Starts True and is cleared only by the radius, oversized and direct-set rate branches.
        ' The two K-Kron2 and 70% Fluoropolymer multiplier blocks near the end run their
        ' multiplication only while it is still True.
        ApplyFinishMultiplier = True
        IsDoor = CSSharedFunctions.CC_IsDoor(Oe_AlumNonDimWindow)
        IsWindow = CSSharedFunctions.CC_IsWindow(Oe_AlumNonDimWindow)
        IsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(Oe_AlumNonDimWindow)
        ExteriorFinishEqualsExteriorSashFinish = CSSharedFunctions.CC_ExtFrameFinishEqualsExtSashFinish(Oe_AlumNonDimWindow)
        IsDoubleHungStudioSameSizeAsDH = CSSharedFunctions.CC_IsDHStudioSameSizeAsDH(Oe_AlumNonDimWindow)
        IsDoubleHungProduct = CSSharedFunctions.CC_IsDoubleHungProduct(Oe_AlumNonDimWindow)
        IsMajestaProduct = CSSharedFunctions.CC_IsMajestaProduct(Oe_AlumNonDimWindow)
        IsMagnumProduct = CSSharedFunctions.CC_IsMagnumProduct(Oe_AlumNonDimWindow)
        IsMultiSlideSystem = CSSharedFunctions.CC_IsMultiSlide(Oe_AlumNonDimWindow)
        IsVistaLuxeDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(Oe_AlumNonDimWindow)
        IsVistaLuxeCasementAwningDirectSet = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(Oe_AlumNonDimWindow)
        CornerSection = CSSharedFunctions.CC_IsCornerSection(Oe_AlumNonDimWindow)
        IsNewKDoorUnit = CSSharedFunctions.CC_IsNewKDoorPanels(Oe_AlumNonDimWindow)
        IsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(Oe_AlumNonDimWindow)
        IsLooseSash = CSSharedFunctions.CC_IsLooseSash(Oe_AlumNonDimWindow)
        IsLooseGlass = CSSharedFunctions.CC_IsLooseGlass(Oe_AlumNonDimWindow)
        IsSingleSlidingProduct = CSSharedFunctions.CC_IsSingleSliding(Oe_AlumNonDimWindow)
        IsDoubleSlidingProduct = CSSharedFunctions.CC_IsDoubleSliding(Oe_AlumNonDimWindow)
        IsTripleSlidingProduct = CSSharedFunctions.CC_IsTripleSliding(Oe_AlumNonDimWindow)
        IsQuadSlidingProduct = CSSharedFunctions.CC_IsQuadSliding(Oe_AlumNonDimWindow)
        If oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Ultra Series" _
                Or oWindow.SeriesName = "Classic Series" Or oWindow.SeriesName = "VistaLuxe Collection" Then
            IsUltraOrHeritageSeries = True
        End If
        'Frame and sash finishes default to the exterior finish type, colors to the exterior color
        If sExteriorFrameFinishExtrusion = "" Then sExteriorFrameFinishExtrusion = sExteriorFinishType
        If strExtrusionExtSash = "" Then strExtrusionExtSash = sExteriorFinishType
        If ExteriorFinishEqualsExteriorSashFinish Then sExteriorFinishType = sExteriorFrameFinishExtrusion
        ' Frame and sash colors fall back to the general exterior color, so the attribute "448"
        ' checks and the color multipliers always receive a color when one is answered anywhere.
        If ExtFrameColor = "" Then ExtFrameColor = ExtColor
        If ExtSashColor = "" Then ExtSashColor = ExtColor
        ' For Classic Series units whose grille GAI equals 20, the sash finish is forced to the
        ' frame finish before the lookup keys are derived.
        If dgrille.GAI = 20 And oWindow.SeriesName = "Classic Series" Then strExtrusionExtSash = sExteriorFrameFinishExtrusion
        ' VistaLuxe casement/awning direct sets are priced as one matched finish. Sash finish and
        ' both colors copy the frame values, and MatchAllExtColors is forced to "Yes", which later
        ' lets the anodized block and the two finish-multiplier blocks run.
        If IsVistaLuxeCasementAwningDirectSet Then
            strExtrusionExtSash = sExteriorFrameFinishExtrusion
            ExtSashColor = ExtFrameColor
            ExtColor = ExtFrameColor
            MatchAllExtColors = "Yes"
        End If

        ' The two lookup keys start as the frame and sash finishes and may be rewritten below to
        ' "Unfinished", "K-Kron2" or "Anodized-Service". The raw finish strings stay unchanged and
        ' are still used for the minimum-charge, anodized and multiplier conditions, so the price
        ' key and the rule checks can disagree on purpose.
        Dim FinishForSSLogicB As String = sExteriorFrameFinishExtrusion
        Dim FinishForSWLogicB As String = strExtrusionExtSash
        If IsWindow Then
            If ChangeSpeciesFrame = "Visible Interior and Exterior" And sExteriorFinishType = "Primed Latex" Then
                sExteriorFinishType = "Unfinished"
                FinishForSSLogicB = "Unfinished"
                FinishForSWLogicB = "Unfinished"
            End If
            ' With a specified species that is not pine, only the frame key becomes Unfinished.
            ' The next test does the same for the sash key, based on the sash species, so a pine
            ' frame with an oak sash changes only FinishForSWLogicB.
            If ChangeSpeciesFrame = "Specify" And Not sExteriorWoodSpecies.Contains("Pine") And sExteriorFinishType = "Primed Latex" Then
                FinishForSSLogicB = "Unfinished"
            End If
            If ChangeSpeciesFrame = "Specify" And Not SaashSpecies.Contains("Pine") And sExteriorFinishType = "Primed Latex" Then
                FinishForSWLogicB = "Unfinished"
            End If
        End If
        ' Sash kits follow the same Primed Latex rule as windows, but only for the sash key and
        ' only for the visible-inside-and-out species choice.
        If IsSashKit And strExtrusionExtSash = "Primed Latex" And ChangeSpeciesFrame = "Visible Interior and Exterior" Then
            FinishForSWLogicB = "Unfinished"
        End If

        ' Door-type products: a frame finish of Primed Latex with a visible-inside-and-out
        ' species, or with a specified species other than pine, prices the frame as Unfinished.
        ' Unlike the window rule above, sExteriorFinishType is left alone here.
        If (IsExteriorDoor Or IsLiftAndSlideProduct Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Or IsSlidingDoorProduct Or IsPivotDoor) And
           (ChangeSpeciesFrame = "Visible Interior and Exterior" Or (ChangeSpeciesFrame = "Specify" And Not sExteriorWoodSpecies.Contains("Pine"))) And
           sExteriorFrameFinishExtrusion = "Primed Latex" Then
            FinishForSSLogicB = "Unfinished"
        End If
        ' The sash-side Primed Latex rule for doors is narrower than the frame rule. It covers
        ' only the visible-inside-and-out choice, and sliding doors only when they have standard
        ' stiles.
        If (IsLiftAndSlideProduct Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Or (IsSlidingDoorProduct And IsStandardPanelStyle)) And
           ChangeSpeciesFrame = "Visible Interior and Exterior" And strExtrusionExtSash = "Primed Latex" Then
            FinishForSWLogicB = "Unfinished"
        End If
        ' The condition tests only the sash key. When the clad profile answer is "Yes" and that
        ' key is Polyester, both keys are priced as K-Kron2.
        If CladProfileMast = "Yes" And FinishForSWLogicB = "Polyester" Then
            FinishForSSLogicB = "K-Kron2"
            FinishForSWLogicB = "K-Kron2"
        End If
        ' Ultra and Classic Series sash kits with true divided lites price the sash side as
        ' K-Kron2 whatever their sash finish is.
        If IsSashKit And (oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "Classic Series") And dgrille.DisplayName = "True Divided Lites" Then
            FinishForSWLogicB = "K-Kron2"
        End If

        'Anodized service pricing
        If FinishForSSLogicB = "Anodized" And CommonConstants.PK_LookupAttribute(oWindow, "448", ExtFrameColor, "-", "-") = "True" Then
            FinishForSSLogicB = "Anodized-Service"
        End If
        If FinishForSWLogicB = "Anodized" And CommonConstants.PK_LookupAttribute(oWindow, "448", ExtSashColor, "-", "-") = "True" Then
            FinishForSWLogicB = "Anodized-Service"
        End If

        If IsDoubleHung Or IsSingleHungProduct Or IsSashKit Or IsPocketWindow Then
            strSlidingWindowStyle = "DH"
        ElseIf IsDoubleSingleHungStudio Then
            strSlidingWindowStyle = "DHS"
        End If

        If IsDoubleHung Or IsSingleHungProduct Then strSlidingWindowDoorStyle = "DH"

        If IsExteriorDoor Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Then
            strSlidingDoorStyle = CommonConstants.PK_LookupAttribute(oWindow, "193", sExteriorNominalSize, "-", "-")
        End If

        'Minimum charges
        dExtFinishMinCharge = DataAccess.LookupPricingAttr("Exterior Finish Minimum Charge 2017", "0", sExteriorFinishType, "", ipb)
        MinimumChargeWoDHDsS = DataAccess.LookupPricingAttr("", "1787", sExteriorFinishType, "", ipb)
        iMinimumChargeStd = DataAccess.LookupPricingAttr("", "1786", sExteriorFinishType, "", ipb)

        ' Every length and section variable is reset to 0 so that a branch that does not apply to
        ' this product contributes nothing when a later formula or rate multiplication reads it.
        ExteriorFinishPriceCutLength = 0
        dDoorFramePerFt = 0
        dDoorPanelPerFt = 0
        dThreePanelSectionWidth = 0
        dDoorFrameSection1PerFt = 0
        dDoorFrameSection2PerFt = 0
        dDoorWideSectionPerFt = 0
        dDoorNarrowSectionPerFt = 0
        dExtWidthOfBSWithSpokes = 0
        dExtHeightOfBSWithSpokes = 0
        PanelSashW = 0
        PanelSashH = 0
        ExteriorFinishPriceFlatStock = 0
        ExteriorFinishPriceExtrusions = 0
        ' The exterior width and height start as oWindow's own size. Sash kits add offsets below,
        ' and most perimeter formulas in this function are built from these two values.
        iExtWidthOfBSWithoutSpokes = oWindow.Width
        iExtHeightOfBSWithoutSpokes = oWindow.Height
        ExteriorFinishPriceSashLength = 0
        dRoughOpeningPerFt3Sides = 0
        ExteriorFinishPriceWidthAndDoubleHeight = 0
        dExtWidthOfGSWithSpokes = 0
        dExtHeightOfTopGSWithSpokes = 0
        dExtHeightOfBottomGSWithSpokes = 0
        ' Next-largest and next sizes are computed for oWindow, while rough-opening, sash OSM and
        ' overall widths are computed for the root window, so sub-units share their parent's rough
        ' opening.
        dNextLargestBSWidth = CSSharedFunctions.CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
        dNextLargestBSHeight = CSSharedFunctions.CustomValue("GetNextLargestBSHeight", oCommon, oWindow)
        dNextWidth = CSSharedFunctions.CustomValue("CalculateNextWidth", oCommon, oWindow)
        dNextHeight = CSSharedFunctions.CustomValue("CalculateNextHeight", oCommon, oWindow)
        dRoughOpeningWidth = CSSharedFunctions.CustomValue("GetRoughOpeningWidth", oCommon, Oe_AlumNonDimWindow)
        dRoughOpeningHeight = CSSharedFunctions.CustomValue("GetRoughOpeningHeight", oCommon, Oe_AlumNonDimWindow)
        dSashOSMWidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", oCommon, Oe_AlumNonDimWindow)
        dSashOSMHeight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oCommon, Oe_AlumNonDimWindow)
        dRoughOpeningPerFt4Sides = CSSharedFunctions.CustomValue("CalculateRoughOpeningPerFt4Sides", oCommon, oWindow)
        dOverallSDWidth = CSSharedFunctions.CustomValue("GetSMGOverallUDWidth", oCommon, Oe_AlumNonDimWindow)
        dWidthMull = CSSharedFunctions.CustomValue("ReturnMultiSlideDoorHeadSideTrackCoverLength", oCommon, oWindow)
        dWidthMull = dWidthMull / 12
        ' Exterior door rough-opening height has a floor of 88. An 80-inch opening is priced as
        ' 88, while 96 stays 96.
        If IsExteriorDoor And dRoughOpeningHeight < 88 Then dRoughOpeningHeight = 88
        ' Sash kits add the same width and height offsets to both the actual and the next-largest
        ' sizes, so the differences between them that the door-panel formulas use stay unchanged.
        If IsSashKit Then
            iExtWidthOfBSWithoutSpokes = iExtWidthOfBSWithoutSpokes + CSSharedFunctions.CustomValue("ReturnSashKitBS2SOWidthOffset", oCommon, oWindow)
            iExtHeightOfBSWithoutSpokes = iExtHeightOfBSWithoutSpokes + CSSharedFunctions.CustomValue("ReturnSashKitBS2SOHeightOffset", oCommon, oWindow)
            dNextLargestBSWidth = dNextLargestBSWidth + CSSharedFunctions.CustomValue("ReturnSashKitBS2SOWidthOffset", oCommon, oWindow)
            dNextLargestBSHeight = dNextLargestBSHeight + CSSharedFunctions.CustomValue("ReturnSashKitBS2SOHeightOffset", oCommon, oWindow)
        End If
        'Next largest glass sizes for sash kits
        If IsSashKit Then
            dGlassWidth = oWindow.glass(0).Width
            dNextLargestGSWidth = CSSharedFunctions.CustomValue("GetNextLargestGSWidth", oCommon, oWindow)
            dNextLargestGSTopHeight = CSSharedFunctions.CustomValue("GetNextLargestTopGSHeight", oCommon, oWindow)
            dNextLargestGSBottomHeight = CSSharedFunctions.CustomValue("GetNextLargestBottomGSHeight", oCommon, oWindow)
            dExtWidthOfGSWithSpokes = dNextLargestGSWidth + (iExtWidthOfBSWithoutSpokes - oWindow.glass(0).Width)
            dExtHeightOfTopGSWithSpokes = dNextLargestGSTopHeight + 3.3125
            dExtHeightOfBottomGSWithSpokes = dNextLargestGSBottomHeight + 3.3125
            ExteriorFinishPriceSashLength = (dNextLargestGSWidth + 6 + (dNextLargestGSTopHeight + dNextLargestGSBottomHeight + 9)) * 2 / 12
        End If
        ' For Garden-Aire units, and for Complementary Forgent - Wood or VistaLuxe sliding doors,
        ' an exterior height of exactly 79.9375 sets the next-largest height to the exact height
        ' plus 2.5, which is 82.4375, replacing the CustomValue result.
        If (sWindowPanelSerie = "Garden-Aire" Or ((sWindowPanelSerie = "Complementary Forgent - Wood" Or IsVistaLuxeProduct) And IsSlidingDoorProduct)) _
                And iExtHeightOfBSWithoutSpokes = 79.9375 Then
            dNextLargestBSHeight = iExtHeightOfBSWithoutSpokes + 2.5
        End If

        'Door panel sizes
        If IsExteriorDoor Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Or IsPivotDoor Then

            ' Takes the sub-units of type 3 and reads only the first one's size as the panel size.
            ' With none present, the panel width and height with spokes stay 0.
            oDoorSubUnits = oWindow.SubUnits.GetByType(3)

            If oDoorSubUnits.Count > 0 Then
                dExtHeightOfBSWithSpokes = oDoorSubUnits(0).Height
                dExtWidthOfBSWithSpokes = oDoorSubUnits(0).Width
            End If

            ' Fiberglass panels use the sash OSM size from the root directly. Otherwise the panel
            ' size is the next-largest size minus the gap between actual and panel size.
            If LPSashMaterial = "Fiberglass" Then
                PanelSashW = dSashOSMWidth
                PanelSashH = dSashOSMHeight
            Else
                ' Per-panel width is the next-largest width per panel minus the gap between actual
                ' width per panel and the sub-unit width. With 72 next-largest, 70.5 actual, 2
                ' panels and a 34 sub-unit: 36 - (35.25 - 34) = 34.75. dNumberOfPanelWide must be
                ' nonzero here.
                PanelSashW = dNextLargestBSWidth / dNumberOfPanelWide -
                             (iExtWidthOfBSWithoutSpokes / dNumberOfPanelWide - dExtWidthOfBSWithSpokes)
                PanelSashH = dNextLargestBSHeight - (iExtHeightOfBSWithoutSpokes - dExtHeightOfBSWithSpokes)
            End If
        End If

        ' Repeats the panel sizing with sliding doors added to the product list. For exterior,
        ' folding, multi-slide and pivot doors it recomputes the same values, and it is the only
        ' place where sliding doors get PanelSashW and PanelSashH.
        If IsExteriorDoor Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Or IsPivotDoor Or IsSlidingDoorProduct Then

            oSlidingDoorSubUnits = oWindow.SubUnits.GetByType(3)

            If oSlidingDoorSubUnits.Count > 0 Then
                dExtWidthOfBSWithSpokes = oSlidingDoorSubUnits(0).Width
                dExtHeightOfBSWithSpokes = oSlidingDoorSubUnits(0).Height
            End If

            If LPSashMaterial = "Fiberglass" Then
                PanelSashW = dSashOSMWidth
                PanelSashH = dSashOSMHeight
            Else
                PanelSashW = dNextLargestBSWidth / dNumberOfPanelWide -
                             (iExtWidthOfBSWithoutSpokes / dNumberOfPanelWide - dExtWidthOfBSWithSpokes)
                PanelSashH = dNextLargestBSHeight - (iExtHeightOfBSWithoutSpokes - dExtHeightOfBSWithSpokes)
            End If
        End If

        ' Sliding-door sash length weights the panel width by 8 and the height by 6. A 34 x 78
        ' panel gives (272 + 468) / 12 = 61.67. It is used by the three-panel AFA branches.
        If IsSlidingDoorProduct Then
            ExteriorFinishPriceSashLength = ((dExtWidthOfBSWithSpokes * 8) _
                                             + (dExtHeightOfBSWithSpokes * 6)) / 12
        End If

        ' Perimeter of the exterior size in feet. 36 x 60 gives (96 * 2) / 12 = 16. French
        ' casements use half the next-largest width, and double-hung and single-hung bays match
        ' neither branch, so their value stays 0.
        If Not (IsDoubleHungBay Or IsSingleHungBay Or IsFrenchCasement Or IsInswingFrenchCasement) Then

            ExteriorFinishPriceExtrusions = ((iExtWidthOfBSWithoutSpokes + iExtHeightOfBSWithoutSpokes) * 2) / 12

        ElseIf IsFrenchCasement Or IsInswingFrenchCasement Then

            ExteriorFinishPriceExtrusions = ((dNextLargestBSWidth / 2 / 12) + (dNextLargestBSHeight / 12)) * 2

        End If

        ' The extrusion length is rounded with step 0.01 and third argument 0 before the casement
        ' branches copy it into the cut length.
        ExteriorFinishPriceExtrusions = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceExtrusions, 0.01, 0)
        If Not IsDoubleHungProduct Then
            ExteriorFinishPriceFlatStock = (((iExtWidthOfBSWithoutSpokes + 0.5) + (iExtHeightOfBSWithoutSpokes + 0.5)) * 2) / 12
        Else
            ExteriorFinishPriceFlatStock = (((iExtWidthOfBSWithoutSpokes + 0.5) + (iExtHeightOfBSWithoutSpokes + 0.5625)) * 2) / 12
        End If

        ExteriorFinishPriceFlatStock = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceFlatStock, 0.01, 0)

        'Lift and slide glass sizes
        If IsLiftAndSlideProduct Then

            ' Collects every "Glass" sub-unit of oWindow, but only the first one sizes the
            ' lift-and-slide sash.
            Dim glsColl As New WeltaRia.WindowList
            Dim oLiftSlidGls As WeltaRia.Window
            For Each oLiftSlidGls In CommonConstants.FindSubUnits(oWindow, "Glass")

                glsColl.Add(oLiftSlidGls)

            Next
            If glsColl.Count > 0 Then
                dExtWidthOfBSWithSpokes = glsColl(0).Width
                dExtHeightOfBSWithSpokes = glsColl(0).Height
                dExtWidthOfBSWithSpokes = dExtWidthOfBSWithSpokes + 7.25
                dExtHeightOfBSWithSpokes = dExtHeightOfBSWithSpokes + 7.25
                ExteriorFinishPriceSashLength = (dExtWidthOfBSWithSpokes + dExtHeightOfBSWithSpokes) * 2 / 12
                ExteriorFinishPriceSashLength = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashLength, 0.01, 0)

            End If

        End If

        ' Uses the same 0.5 allowances as the flat stock but never the double-hung 0.5625. Its
        ' only use is the cut length of custom-size Magnum sash kits.
        dFlatStockPerFtCustom = (((iExtWidthOfBSWithoutSpokes + 0.5) + (iExtHeightOfBSWithoutSpokes + 0.5)) * 2) / 12
        dFlatStockPerFtCustom = SharedLibrary.MathHelpers.Round(dFlatStockPerFtCustom, 0.01, 0)

        ' Three sides of the rough opening: the width once and the height twice. With 72 and the
        ' 88 floor, (72 + 176) / 12 = 20.67. Multi-slide systems use the overall width from
        ' GetSMGOverallUDWidth in place of the rough-opening width.
        dRoughOpeningPerFt3Sides = (dRoughOpeningWidth + dRoughOpeningHeight * 2) / 12
        If IsLiftAndSlideProduct Then
            dRoughOpeningPerFt3Sides = (dRoughOpeningWidth + dRoughOpeningHeight * 2) / 12
        ElseIf IsMultiSlideSystem Then
            dRoughOpeningPerFt3Sides = (dOverallSDWidth + dRoughOpeningHeight * 2) / 12
        End If
        dRoughOpeningPerFt3Sides = SharedLibrary.MathHelpers.Round(dRoughOpeningPerFt3Sides, 0.01, 0)

        dFlatStockPerFt4Sides = (((dNextLargestBSWidth + 0.5) + (dNextLargestBSHeight + 0.5)) * 2) / 12
        dFlatStockPerFt4Sides = SharedLibrary.MathHelpers.Round(dFlatStockPerFt4Sides, 0.01, 0)

        ExteriorFinishPricePerimeterFt = (((dNextLargestBSWidth / 12) + (dNextLargestBSHeight / 12)) * 2)
        If IsCasementProductOverall And sExteriorNominalSize.Contains("L-Series") Then
            ExteriorFinishPricePerimeterFt = (SharedLibrary.MathHelpers.Round((dNextLargestBSWidth - 4) / 12, 0.01, 1) +
                                              SharedLibrary.MathHelpers.Round(dNextLargestBSHeight / 12, 0.01, 1)) * 2
        End If
        ExteriorFinishPricePerimeterFt = SharedLibrary.MathHelpers.Round(ExteriorFinishPricePerimeterFt, 0.01, 0)

        RadExteriorFinishPerFt = (dNextLargestBSWidth + dNextLargestBSHeight) * 2 / 12
        If IsCasementProductOverall And sExteriorNominalSize.Contains("L-Series") Then
            RadExteriorFinishPerFt = (dNextLargestBSWidth - dNumberWide * 2 + dNextLargestBSHeight) * 2 / 12
        ElseIf IsFrenchCasement Or IsInswingFrenchCasement Then
            RadExteriorFinishPerFt = ((dNextLargestBSWidth / 2 / 12) + (dNextLargestBSHeight / 12)) * 2
        End If
        RadExteriorFinishPerFt = SharedLibrary.MathHelpers.Round(RadExteriorFinishPerFt, 0.01, 0)

        'Cut length for casements, transoms, tilt turns and direct sets
        If IsCasementProduct Or IsSlidingDoorOrWindowTransomProduct Or IsSwingingDoorTransomProduct Or IsTiltTurn Or
           IsVistaLuxeDirectSet Or IsVistaLuxeCasementAwningDirectSet Then

            ' Cut-length priority for casement-type, transom, tilt-turn and VistaLuxe direct-set
            ' units: tilt turns use flat stock, inswing casements use extrusions, standard-size
            ' L-Series rectangles use their own formula, and all others use extrusions.
            If IsTiltTurn Then
                ExteriorFinishPriceCutLength = ExteriorFinishPriceFlatStock
            ElseIf IsInswingCasement Or IsInswingFrenchCasement Then
                ExteriorFinishPriceCutLength = ExteriorFinishPriceExtrusions
            ElseIf sExteriorNominalSize.Contains("L-Series") And IsStandardOrGeoDir And Not IsCustomSizeUnit Then
                ' L-Series takes 4 off the width before doubling. A 36 x 60 unit gives (32 + 60) *
                ' 2 / 12 = 15.33.
                ExteriorFinishPriceCutLength = (iExtWidthOfBSWithoutSpokes - 4 + iExtHeightOfBSWithoutSpokes) * 2 / 12
            Else
                ExteriorFinishPriceCutLength = ExteriorFinishPriceExtrusions
            End If

            ' Multi-sash transoms are priced as one perimeter per sash, with the width split
            ' evenly. Two sashes in a 60 x 20 frame give (30 + 20) * 2 / 12 * 2 = 16.67. Any other
            ' answer keeps the cut length chosen above.
            If IsSwingingDoorTransomProduct Or IsSlidingDoorOrWindowTransomProduct Then
                If SashInTransomFrame = "2 Sash in 1 Frame" Then
                    ExteriorFinishPriceCutLength = (iExtWidthOfBSWithoutSpokes / 2 + iExtHeightOfBSWithoutSpokes) * 2 / 12 * 2
                ElseIf SashInTransomFrame = "3 Sash in 1 Frame" Then
                    ExteriorFinishPriceCutLength = (iExtWidthOfBSWithoutSpokes / 3 + iExtHeightOfBSWithoutSpokes) * 2 / 12 * 3
                ElseIf SashInTransomFrame = "4 Sash in 1 Frame" Then
                    ExteriorFinishPriceCutLength = (iExtWidthOfBSWithoutSpokes / 4 + iExtHeightOfBSWithoutSpokes) * 2 / 12 * 4
                End If
            End If

        End If

        'Cut length for hung and sliding windows
        If (IsDoubleHung Or IsSingleHungProduct Or IsDoubleSingleHungStudio Or IsDoubleSliderProduct Or IsSingleSlidingProduct Or
            IsDoubleSlidingProduct Or IsTripleSlidingProduct Or IsQuadSlidingProduct Or IsTripleSliderProduct Or IsDHSProduct Or
            IsDoubleHungBay Or IsSingleHungBay Or IsPocketWindow) AndAlso Not IsSashKit Then

            ' Hung and sliding windows, excluding sash kits, take the first matching case.
            ' Standard-size rectangles that are not KP2 Primed and not Magnum, Old World Classic
            ' or Majesta round each side separately with step 0.01 and third argument 1 before
            ' doubling.
            If (IsDoubleHung Or IsPocketWindow Or IsSingleHungProduct Or IsDoubleSliderProduct Or IsSingleSlidingProduct Or
                IsDoubleSlidingProduct Or IsDoubleHungBay Or IsSingleHungBay) And IsStandardOrGeoDir And
               sExteriorNominalSize <> "Oversized" And sExteriorFrameFinishExtrusion <> "KP2 Primed" And
               Not (IsMagnumProduct Or sWindowPanelSerie = "Old World Classic" Or IsMajestaProduct) Then

                ' With 36 x 60, (36.5 / 12) = 3.042 and (60.5625 / 12) = 5.047 are each rounded
                ' first and then doubled, so the rounding happens twice per side pair rather than
                ' once on the total.
                ExteriorFinishPriceCutLength = SharedLibrary.MathHelpers.Round((dNextLargestBSWidth + 0.5) / 12, 0.01, 1) * 2 +
                                               SharedLibrary.MathHelpers.Round((dNextLargestBSHeight + 0.5625) / 12, 0.01, 1) * 2

            ElseIf IsDHSProduct And IsStandardOrGeoDir And Not IsRadiusHead And sExteriorNominalSize <> "Oversized" And
                   sExteriorFrameFinishExtrusion <> "KP2 Primed" And
                   Not (IsMagnumProduct Or sWindowPanelSerie = "Old World Classic" Or IsMajestaProduct) Then

                ExteriorFinishPriceCutLength = (dNextLargestBSWidth + 0.5) / 12 * 2 + (dNextLargestBSHeight + 0.5) / 12 * 2

            ElseIf (IsDoubleHung Or IsPocketWindow Or IsSingleHungProduct Or IsDoubleSliderProduct Or IsSingleSlidingProduct Or
                    IsDoubleSlidingProduct Or IsDHSProduct Or IsDoubleHungBay Or IsSingleHungBay) And
                   Not (IsMagnumProduct Or sWindowPanelSerie = "Old World Classic" Or IsMajestaProduct) Then

                ' Catches every other non-premium hung or sliding window, including DHS units that
                ' failed the case above. As a result, the two DHS cases that follow are reached
                ' only by Magnum, Old World Classic or Majesta DHS units.
                ExteriorFinishPriceCutLength = (dNextLargestBSWidth + dNextLargestBSHeight) * 2 / 12

            ElseIf IsDHSProduct And IsStdRoundTop Then

                ExteriorFinishPriceCutLength = (dRoughOpeningWidth + dRoughOpeningHeight) * 2 / 12

            ElseIf IsDHSProduct And Not IsStdRoundTop Then

                ExteriorFinishPriceCutLength = ExteriorFinishPriceExtrusions

            ElseIf IsDoubleSingleHungStudio And IsStandardOrGeoDir And Not IsRadiusHead And sExteriorNominalSize <> "Oversized" And
                   sExteriorFrameFinishExtrusion <> "KP2 Primed" And
                   Not (IsMagnumProduct Or sWindowPanelSerie = "Old World Classic" Or IsMajestaProduct) Then

                ' Double/single-hung studios are not in the earlier product lists, so they first
                ' reach this case. A studio the same size as a double hung rounds the next width
                ' rather than the next-largest width.
                ExteriorFinishPriceCutLength = (((dNextLargestBSWidth + 0.5) + (dNextLargestBSHeight + 0.5625)) * 2) / 12
                If IsDoubleSingleHungStudio And IsDoubleHungStudioSameSizeAsDH Then
                    ExteriorFinishPriceCutLength = SharedLibrary.MathHelpers.Round((dNextWidth + 0.5) / 12, 0.01, 1) * 2 +
                                                   SharedLibrary.MathHelpers.Round((dNextLargestBSHeight + 0.5625) / 12, 0.01, 1) * 2
                End If

            ElseIf IsDoubleSingleHungStudio And Not (IsMagnumProduct Or sWindowPanelSerie = "Old World Classic" Or IsMajestaProduct) Then

                ExteriorFinishPriceCutLength = (dNextLargestBSWidth + dNextLargestBSHeight) * 2 / 12

            ElseIf (IsTripleSliderProduct Or IsTripleSlidingProduct Or IsQuadSlidingProduct) And IsStandardOrGeoDir And Not IsRadiusHead And
                   sExteriorNominalSize <> "Oversized" And sExteriorFrameFinishExtrusion <> "KP2 Primed" Then

                ' Triple and quad sliders round the summed width and height with step 1 and third
                ' argument 2 before doubling and dividing by 12.
                ExteriorFinishPriceCutLength = SharedLibrary.MathHelpers.Round(dNextLargestBSWidth + 0.5 + (dNextLargestBSHeight + 0.5625), 1, 2) * 2 / 12

            ElseIf IsTripleSliderProduct Or IsTripleSlidingProduct Or IsQuadSlidingProduct Then

                ExteriorFinishPriceCutLength = (dNextLargestBSWidth + dNextLargestBSHeight) * 2 / 12

            ElseIf IsMagnumProduct Or sWindowPanelSerie = "Old World Classic" Or IsMajestaProduct Then

                ' Reached by Magnum, Old World Classic and Majesta units that no earlier case
                ' took, such as a Magnum double hung. Each padded side is rounded with step 1
                ' before the perimeter is formed.
                ExteriorFinishPriceCutLength = (SharedLibrary.MathHelpers.Round(dNextLargestBSWidth + 0.5, 1, 2) +
                                                SharedLibrary.MathHelpers.Round(dNextLargestBSHeight + 0.5, 1, 2)) * 2 / 12

            End If
        End If

        If IsSashKit Then
            dSmgNextLargestGSWidth = CSSharedFunctions.CustomValue("GetNextLargestGSWidth", oCommon, oWindow)
            dSmgNextLargestGSTopHeight = CSSharedFunctions.CustomValue("GetNextLargestTopGSHeight", oCommon, oWindow)
            dSmgNextLargestGSBottomHeight = CSSharedFunctions.CustomValue("GetNextLargestBottomGSHeight", oCommon, oWindow)
            If sWindowPanelSerie <> "Magnum" And sExteriorNominalSize <> "Oversized" Then
                ExteriorFinishPriceCutLength = ExteriorFinishPriceSashLength
            ElseIf sWindowPanelSerie <> "Magnum" Then
                ExteriorFinishPriceCutLength = ExteriorFinishPriceSashLength
            ElseIf sWindowPanelSerie = "Magnum" And Not IsCustomSizeUnit Then
                ' Magnum sash kits sum two sash perimeters: the glass width plus 4.125 against the
                ' top height plus 3.3125, and against the bottom height plus 4.375. Width 30 with
                ' heights 25 and 25 gives ((34.125 + 28.3125) * 2 + (34.125 + 29.375) * 2) / 12 =
                ' 21.66.
                ExteriorFinishPriceCutLength = (((dSmgNextLargestGSWidth + 4.125) _
                                               + (dSmgNextLargestGSTopHeight + 3.3125)) * 2 _
                                               + ((dSmgNextLargestGSWidth + 4.125) _
                                               + (dSmgNextLargestGSBottomHeight + 4.375)) * 2) / 12
                ExteriorFinishPriceCutLength = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceCutLength, 0.01, 2)
            ElseIf sWindowPanelSerie = "Magnum" And IsCustomSizeUnit Then
                ExteriorFinishPriceCutLength = dFlatStockPerFtCustom
            End If
        End If

        ' The width once plus the height twice, for the three-panel AFA door branches.
        ExteriorFinishPriceWidthAndDoubleHeight = (iExtHeightOfBSWithoutSpokes * 2 + iExtWidthOfBSWithoutSpokes) / 12

        'Sliding door frame lengths
        If Not (IsSlidingDoorProduct And IsUltraOrHeritageSeries) Then
            dDoorFramePerFt = (SharedLibrary.MathHelpers.Round(dNextLargestBSWidth, 2, 2) + SharedLibrary.MathHelpers.Round(dNextLargestBSHeight, 2, 2) * 2) / 12
        ElseIf Not (sExteriorNominalSize.StartsWith("3-6") Or sExteriorNominalSize.StartsWith("10-0")) And Not sExteriorNominalSize.Contains("6-6") Then
            dDoorFramePerFt = (dNextLargestBSHeight * 2 + dNextLargestBSWidth) / 12
        ElseIf sExteriorNominalSize.StartsWith("3-6") Or sExteriorNominalSize.StartsWith("10-0") Then
            ' For 3-6 and 10-0 sizes, 3 per panel comes off the width. With a 72 width and 2
            ' panels: (2 * 82 + 66) / 12 = 19.17 for an 82 height.
            dDoorFramePerFt = (dNextLargestBSHeight * 2 + (dNextLargestBSWidth - dNumberOfPanelWide * 3)) / 12
        Else
            dDoorFramePerFt = (dNextLargestBSHeight * 2 + (dNextLargestBSWidth + dNumberOfPanelWide * 0.5)) / 12
        End If

        ' The three-panel section width is the panel width plus 2.25, less 3 for 10-0 sizes or
        ' less 0.5 for 6-6(Remod) sizes. Section 1 and the three-panel section lengths below
        ' depend on it.
        If IsSlidingDoorProduct And dNumberOfPanelWide = 3 Then
            dThreePanelSectionWidth = dExtWidthOfBSWithSpokes + 2.25
            If IsSlidingDoorProduct And dNumberOfPanelWide = 3 And sExteriorNominalSize.Contains("10-0") Then
                dThreePanelSectionWidth -= 3
            ElseIf IsSlidingDoorProduct And dNumberOfPanelWide = 3 And sExteriorNominalSize.Contains("6-6(Remod)") Then
                dThreePanelSectionWidth = dThreePanelSectionWidth - 0.5
            End If
        End If

        ' The door panel perimeter from PanelSashW and PanelSashH. A 6-6 sliding door takes 3 off
        ' the width, but a "6-6(Remod)" size starts with "6-6" and then matches "Remod", which
        ' restores the full width.
        If IsSlidingDoorProduct Or IsExteriorDoor Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Or IsPivotDoor Then
            dDoorPanelPerFt = (PanelSashW + PanelSashH) * 2 / 12
            If IsSlidingDoorProduct And sExteriorNominalSize.StartsWith("6-6") Then
                dDoorPanelPerFt = (PanelSashW - 3 + PanelSashH) * 2 / 12
            End If
            If sExteriorNominalSize.Contains("Remod") Then
                dDoorPanelPerFt = (PanelSashW + PanelSashH) * 2 / 12
            End If
        End If

        ' Four-panel sliding doors split the width minus 1.6875 evenly between two sections, and
        ' each section carries both heights. Three-panel doors give section 1 the width outside
        ' the three-panel section, with 9 more off for 10-0 sizes.
        If IsSlidingDoorProduct And dNumberOfPanelWide = 4 Then
            dDoorFrameSection1PerFt = ((dNextLargestBSWidth - 1.6875) / 2 + dNextLargestBSHeight * 2) / 12
        ElseIf IsSlidingDoorProduct And dNumberOfPanelWide = 3 Then
            dDoorFrameSection1PerFt = (dNextLargestBSWidth - dThreePanelSectionWidth + dNextLargestBSHeight * 2) / 12
            If IsSlidingDoorProduct And dNumberOfPanelWide = 3 And sExteriorNominalSize.Contains("10-0") Then
                dDoorFrameSection1PerFt = (dNextLargestBSWidth - 9 - dThreePanelSectionWidth + dNextLargestBSHeight * 2) / 12
            End If
        End If

        If IsSlidingDoorProduct And dNumberOfPanelWide = 3 Then
            ' Section 2 of a three-panel door is one panel width plus 2.25 plus both heights.
            ' Four-panel doors repeat the section 1 formula.
            dDoorFrameSection2PerFt = (PanelSashW + 2.25 + dNextLargestBSHeight * 2) / 12
        ElseIf IsSlidingDoorProduct And dNumberOfPanelWide = 4 Then
            dDoorFrameSection2PerFt = ((dNextLargestBSWidth - 1.6875) / 2 + dNextLargestBSHeight * 2) / 12
        End If

        If IsSlidingDoorProduct And dNumberOfPanelWide = 3 Then
            dDoorNarrowSectionPerFt = (dThreePanelSectionWidth + iExtHeightOfBSWithoutSpokes) * 2 / 12
        End If

        If IsSlidingDoorProduct And dNumberOfPanelWide = 3 Then
            dDoorWideSectionPerFt = (iExtWidthOfBSWithoutSpokes - dThreePanelSectionWidth + iExtHeightOfBSWithoutSpokes) * 2 / 12
        End If

        If IsSlidingDoorProduct And dNumberOfPanelWide = 3 And sExteriorNominalSize.Contains("10-0") Then
            dDoorWideSectionPerFt = (iExtWidthOfBSWithoutSpokes - 6 - dThreePanelSectionWidth + iExtHeightOfBSWithoutSpokes) * 2 / 12
        End If

        ' The final cut length and whole door frame and panel lengths are rounded with step 0.1.
        ' The frame sections are rounded with step 0.01. All rate branches below read these
        ' rounded values.
        ExteriorFinishPriceCutLength = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceCutLength, 0.1, 2)
        dDoorFramePerFt = SharedLibrary.MathHelpers.Round(dDoorFramePerFt, 0.1, 2)
        dDoorPanelPerFt = SharedLibrary.MathHelpers.Round(dDoorPanelPerFt, 0.1, 2)
        dDoorFrameSection1PerFt = SharedLibrary.MathHelpers.Round(dDoorFrameSection1PerFt, 0.01, 0)
        dDoorFrameSection2PerFt = SharedLibrary.MathHelpers.Round(dDoorFrameSection2PerFt, 0.01, 0)
        dDoorWideSectionPerFt = SharedLibrary.MathHelpers.Round(dDoorWideSectionPerFt, 0.01, 0)
        dDoorNarrowSectionPerFt = SharedLibrary.MathHelpers.Round(dDoorNarrowSectionPerFt, 0.01, 0)

        ' Only units flagged by CC_ExtPrice get finish pricing. Otherwise both running amounts
        ' stay 0, and only the sill-nosing charge can reach the result.
        If IsExtPrice Then

            ' Length-based window pricing applies to Heritage windows with matching frame and sash
            ' finishes or a direct-set frame type, to Ultra and VistaLuxe windows with matched
            ' colors or a direct-set frame type, to VistaLuxe direct sets and to all sash kits.
            ' Other windows use the separate frame and sash path below.
            If (IsWindow And ((oWindow.SeriesName = "Heritage Series" And (sExteriorFrameFinishExtrusion = strExtrusionExtSash Or FrameType.Contains("Direct Set"))) Or
                              ((oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection") And (MatchAllExtColors = "Yes" Or FrameType.Contains("Direct Set"))))) Or
               IsVistaLuxeDirectSet Or IsSashKit Then

                ' The standard rate branch for non-oversized, non-direct-set, non-transom,
                ' non-premium units. It excludes 70% Fluoropolymer sashes that pass the attribute
                ' "448" test, and Mica sashes, when the grille shows true divided lites.
                If sExteriorNominalSize <> "Oversized" And
                   (IsStandardOrGeoDir Or (Not IsGeometricProduct And Not IsRadiusHead)) And
                   Not IsDirectSetProduct And
                   Not (IsSlidingDoorOrWindowTransomProduct Or (IsSwingingDoorTransomProduct And sExteriorFrameFinishExtrusion <> "Unfinished")) And
                   Not IsSashKit And
                   Not (IsMagnumProduct Or sWindowPanelSerie = "Old World Classic" Or IsMajestaProduct) And
                   Not (((strExtrusionExtSash.Contains("70% Fluoropolymer") And CommonConstants.PK_LookupAttribute(oWindow, "448", ExtColor, "-", "-") = "True") Or
                         strExtrusionExtSash = "Mica 70% Fluoropolymer") And dgrille.DisplayName = "True Divided Lites") And
                   Not IsVistaLuxeDirectSet Then

                    ' Attribute "38" is a per-foot rate keyed by the frame-side key, so a 16 ft
                    ' cut length at a rate of 4 gives 64 before rounding.
                    Dim dStdFinishRate As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "38", "-", "-", ipb)
                    ExteriorFinishPriceTotal = ExteriorFinishPriceCutLength * dStdFinishRate
                    ' KP2 Primed casements round to a 0.05 step, and every other case rounds to a
                    ' step of 1.
                    If sExteriorFrameFinishExtrusion <> "KP2 Primed" Or Not IsCasementProduct Then
                        ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 1, 2)
                    Else
                        ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 0.05, 2)
                    End If
                    ' The minimum charge applies only for the listed finishes and never to DHS or
                    ' custom-size units. A 40 price against a 55 minimum becomes 55.
                    If ExteriorFinishPriceTotal < dExtFinishMinCharge And
                       (sExteriorFinishType = "K-Kron2" Or sExteriorFinishType = "Anodized" Or sExteriorFrameFinishExtrusion = "KP2 Primed" Or
                        sExteriorFrameFinishExtrusion = "Unfinished" Or sExteriorFrameFinishExtrusion = "Double Coat Clear" Or
                        sExteriorFrameFinishExtrusion = "Stain with Double Coat Sealer") And
                       (Not IsDHSProduct And Not IsCustomSizeUnit) Then
                        ExteriorFinishPriceTotal = dExtFinishMinCharge
                    End If

                ElseIf (sExteriorNominalSize <> "Oversized" And IsStandardOrGeoDir And Not IsDirectSetProduct And
                        (Not IsSlidingDoorOrWindowTransomProduct And Not IsSwingingDoorTransomProduct) And Not IsSashKit And
                        (IsMagnumProduct Or sWindowPanelSerie = "Old World Classic" Or IsMajestaProduct)) Or IsTiltTurn Then

                    ' Premium products of standard size and tilt-turn units use attribute "42". No
                    ' minimum charge and no multiplier change applies here.
                    Dim dPremiumFinishRate As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "42", "-", "-", ipb)
                    ExteriorFinishPriceTotal = ExteriorFinishPriceCutLength * dPremiumFinishRate
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 1, 2)

                ElseIf IsRadiusHead And
                       Not (IsStdRoundTop And Not IsSpecialRadius And (FinishForSSLogicB = "K-Kron2" Or sExteriorFrameFinishExtrusion = "Unfinished")) And
                       Not IsSashKit And
                       (Not (oWindow.SeriesName = "Classic Series" And (FrameType = "Direct Set" And IsStdRoundTop)) Or dgrille.DisplayName = "True Divided Lites") Then

                    ' Radius heads not priced as a standard round top in K-Kron2 or Unfinished use
                    ' attribute "48". A K-Kron2 sash without a special radius switches off the
                    ' later finish multipliers, and the KP2 Primed minimum comes from attribute
                    ' "1787".
                    Dim dRadiusFinishRate As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "48", "-", "-", ipb)
                    ExteriorFinishPriceTotal = ExteriorFinishPriceCutLength * dRadiusFinishRate
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 1, 2)
                    If Not IsSpecialRadius And strExtrusionExtSash = "K-Kron2" Then
                        ApplyFinishMultiplier = False
                    End If
                    If ExteriorFinishPriceTotal < MinimumChargeWoDHDsS And sExteriorFrameFinishExtrusion = "KP2 Primed" Then
                        ExteriorFinishPriceTotal = MinimumChargeWoDHDsS
                    End If

                ElseIf (FinishForSSLogicB = "K-Kron2" And IsRadiusHead And IsStdRoundTop) Or
                       (oWindow.SeriesName = "Classic Series" And FrameType = "Direct Set") Then

                    ' The rate is always looked up with the literal "K-Kron2" key, even when this
                    ' branch is entered as a Classic Series direct set with another finish.
                    Dim dKKronRadiusRate As Single = oWindow.LookupPricingAttr("K-Kron2", "462", "-", "-", ipb)
                    ExteriorFinishPriceTotal = ExteriorFinishPriceCutLength * dKKronRadiusRate
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 1, 2)
                    If ExteriorFinishPriceTotal < MinimumChargeWoDHDsS And
                       (sExteriorFrameFinishExtrusion = "K-Kron2" Or sExteriorFrameFinishExtrusion = "Double Coat Clear" Or
                        sExteriorFrameFinishExtrusion = "Stain with Double Coat Sealer") Then
                        ExteriorFinishPriceTotal = MinimumChargeWoDHDsS
                    End If

                ElseIf FinishForSSLogicB = "Unfinished" And IsRadiusHead And IsStdRoundTop Then

                    ' Unfinished standard round tops use the "Unfinished" attribute "462" rate and
                    ' round to a 0.05 step, with no minimum charge.
                    Dim dUnfinishedRadiusRate As Single = oWindow.LookupPricingAttr("Unfinished", "462", "-", "-", ipb)
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceCutLength * dUnfinishedRadiusRate, 0.05, 2)

                ElseIf (sExteriorNominalSize = "Oversized" Or (IsInswingCasement Or (IsInswingFrenchCasement And sExteriorNominalSize.Contains("W-Series"))) Or IsVistaLuxeDirectSet) And
                       IsStandardOrGeoDir And Not IsSashKit Then

                    ' Oversized units, inswing casements, W-Series inswing French casements and
                    ' VistaLuxe direct sets that are rectangles use attribute "1785" through
                    ' DataAccess. Premium series round again to a step of 1, and non-Ultra units
                    ' skip the later multipliers.
                    Dim dOversizedFinishRate As Single = DataAccess.LookupPricingAttr("", "1785", FinishForSSLogicB, "", ipb)
                    ExteriorFinishPriceTotal = ExteriorFinishPriceCutLength * dOversizedFinishRate
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 0.05, 2)
                    If IsMagnumProduct Or sWindowPanelSerie = "Old World Classic" Or IsMajestaProduct Then
                        ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 1, 2)
                    End If
                    If oWindow.SeriesName <> "Ultra Series" Then
                        ApplyFinishMultiplier = False
                    End If
                    If ExteriorFinishPriceTotal < dExtFinishMinCharge And
                       (FinishForSSLogicB = "K-Kron2" Or sExteriorFrameFinishExtrusion = "KP2 Primed" Or sExteriorFrameFinishExtrusion = "Unfinished" Or
                        sExteriorFrameFinishExtrusion = "Double Coat Clear" Or sExteriorFrameFinishExtrusion = "Stain with Double Coat Sealer") Then
                        ExteriorFinishPriceTotal = dExtFinishMinCharge
                    End If

                ElseIf (IsGeometricProduct And Hinging = "Stationary") Or IsDirectSetProduct Or
                       ((IsSlidingDoorOrWindowTransomProduct Or IsSwingingDoorTransomProduct) And FinishForSSLogicB <> "K-Kron2") Then

                    ' Stationary geometric units, direct sets and non-K-Kron2 transoms use
                    ' attribute "463". They clear the later multipliers unless the unit is Ultra
                    ' Series, and they use the attribute "1786" minimum.
                    Dim dDirectSetFinishRate As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "463", "-", "-", ipb)
                    ExteriorFinishPriceTotal = ExteriorFinishPriceCutLength * dDirectSetFinishRate
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 0.05, 2)
                    If oWindow.SeriesName <> "Ultra Series" Then
                        ApplyFinishMultiplier = False
                    End If
                    If ExteriorFinishPriceTotal < iMinimumChargeStd And
                       (FinishForSSLogicB = "K-Kron2" Or sExteriorFrameFinishExtrusion = "KP2 Primed" Or sExteriorFrameFinishExtrusion = "Unfinished" Or
                        sExteriorFrameFinishExtrusion = "Double Coat Clear" Or sExteriorFrameFinishExtrusion = "Stain with Double Coat Sealer") Then
                        ExteriorFinishPriceTotal = iMinimumChargeStd
                    End If

                ElseIf IsGeometricProduct Then

                    ' Any remaining geometric unit also uses attribute "463" but rounds to a step
                    ' of 1, keeps the later multipliers, and applies the minimum only for K-Kron2,
                    ' KP2 Primed and Unfinished.
                    Dim dGeometricFinishRate As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "463", "-", "-", ipb)
                    ExteriorFinishPriceTotal = ExteriorFinishPriceCutLength * dGeometricFinishRate
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 1, 2)
                    If ExteriorFinishPriceTotal < dExtFinishMinCharge And
                       (FinishForSSLogicB = "K-Kron2" Or sExteriorFrameFinishExtrusion = "KP2 Primed" Or sExteriorFrameFinishExtrusion = "Unfinished") Then
                        ExteriorFinishPriceTotal = dExtFinishMinCharge
                    End If

                ElseIf sExteriorNominalSize <> "Oversized" And IsSwingingDoorTransomProduct And FinishForSSLogicB = "K-Kron2" And
                       SashInTransomFrame <> "2 Sash in 1 Frame" Then

                    ' K-Kron2 swinging-door transoms that are not two-sash-in-one-frame are a flat
                    ' price keyed by nominal size, not a length times a rate, and have no minimum
                    ' check.
                    Dim dKKronTransomPrice As Single = DataAccess.LookupPricingAttr("Exterior KKron - Std Door Transom 2017", "0", sExteriorNominalSize, "", ipb)
                    ExteriorFinishPriceTotal = dKKronTransomPrice

                ElseIf sExteriorNominalSize <> "Oversized" And IsSwingingDoorTransomProduct And FinishForSSLogicB = "K-Kron2" And
                       SashInTransomFrame = "2 Sash in 1 Frame" Then

                    Dim dKKronTransom2SashPrice As Single = DataAccess.LookupPricingAttr("Exterior KKron - Std Door Transom 2Sash1Frame 2017", "0", sExteriorNominalSize, "", ipb)
                    ExteriorFinishPriceTotal = dKKronTransom2SashPrice
                    If ExteriorFinishPriceTotal < dExtFinishMinCharge And
                       (FinishForSSLogicB = "K-Kron2" Or sExteriorFrameFinishExtrusion = "KP2 Primed" Or sExteriorFrameFinishExtrusion = "Unfinished") Then
                        ExteriorFinishPriceTotal = dExtFinishMinCharge
                    End If

                ElseIf IsSashKit Then

                    ' Sash kits price their cut length with the sash-side key and attribute "44".
                    Dim dSashKitFinishRate As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "44", "-", "-", ipb)
                    ExteriorFinishPriceTotal = ExteriorFinishPriceCutLength * dSashKitFinishRate
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 1, 2)

                End If

            ElseIf IsWindow Then

                'Frame finish
                If (Not sExteriorFrameFinishExtrusion.Contains("70% Fluoropolymer")) Or
                   (sExteriorFrameFinishExtrusion.Contains("70% Fluoropolymer") And CommonConstants.PK_LookupAttribute(oWindow, "448", ExtFrameColor, "-", "-") = "True") Or
                   sExteriorFrameFinishExtrusion = "Mica 70% Fluoropolymer" Then
                    ' Windows off the length-based path price frame and sash separately. The frame
                    ' amount goes into ExteriorFinishPriceTotal at attribute "504", and 70%
                    ' Fluoropolymer frames are priced only when attribute "448" is "True" for the
                    ' frame color.
                    Dim dFrameFinishRate As Single = oWindow.LookupPricingAttr(sExteriorFrameFinishExtrusion, "504", "-", "-", ipb)
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceCutLength * dFrameFinishRate, 1, 2)
                End If
                If ((sExteriorFrameFinishExtrusion = "K-Kron2" Or sExteriorFrameFinishExtrusion.Contains("70% Fluoropolymer") Or sExteriorFrameFinishExtrusion = "Anodized") And
                    CommonConstants.PK_LookupAttribute(oWindow, "448", ExtFrameColor, "-", "-") = "True") Or
                   sExteriorFrameFinishExtrusion = "Mica 70% Fluoropolymer" Then
                    ' The attribute "31" multiplier replaces the frame amount with a 0.05-step
                    ' result. A 50 base at 1.2 gives 60.
                    Dim dFrameFinishMultiplier As Single = oWindow.LookupPricingAttr(sExteriorFrameFinishExtrusion, "31", "-", "-", ipb)
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal * dFrameFinishMultiplier, 0.05, 2)
                End If
                ' An anodized frame with a nonzero price gets the anodized table multiplier keyed
                ' by dDHingeing. Champagne or Auburn in either color field then multiplies by the
                ' frame color's attribute "22" value.
                If ExteriorFinishPriceTotal <> 0 And sExteriorFrameFinishExtrusion = "Anodized" Then
                    Dim dFrameAnodizedMultiplier As Single = DataAccess.LookupPricingAttr("Exterior Finish Multiplier - Anodized 2017", "0", dDHingeing, "", ipb)
                    Dim dFrameAnodizedPrice As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal * dFrameAnodizedMultiplier, 0.05, 2)
                    ExteriorFinishPriceTotal = dFrameAnodizedPrice
                    If ExtColor = "Champagne" Or ExtColor = "Auburn" Or ExtFrameColor = "Auburn" Or ExtFrameColor = "Champagne" Then
                        Dim dFrameColorMultiplier As Single = oWindow.LookupPricingAttr(ExtFrameColor, "22", "-", "-", ipb)
                        ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal * dFrameColorMultiplier, 0.05, 2)
                    End If
                End If

                'Sash finish
                If ((Not strExtrusionExtSash.Contains("70% Fluoropolymer")) Or
                    (strExtrusionExtSash.Contains("70% Fluoropolymer") And CommonConstants.PK_LookupAttribute(oWindow, "448", ExtSashColor, "-", "-") = "True") Or
                    strExtrusionExtSash = "Mica 70% Fluoropolymer") And Not IsDirectSetProduct Then
                    ' The sash amount goes into ExteriorFinishPriceSashExtrusions at attribute
                    ' "505" and is skipped for direct sets, so a direct-set window carries only
                    ' the frame amount.
                    Dim dSashFinishRate As Single = oWindow.LookupPricingAttr(strExtrusionExtSash, "505", "-", "-", ipb)
                    ExteriorFinishPriceSashExtrusions = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceCutLength * dSashFinishRate, 1, 2)
                End If
                If ((strExtrusionExtSash = "K-Kron2" Or strExtrusionExtSash.Contains("70% Fluoropolymer") Or strExtrusionExtSash = "Anodized") And
                    CommonConstants.PK_LookupAttribute(oWindow, "448", ExtSashColor, "-", "-") = "True") Or
                   strExtrusionExtSash = "Mica 70% Fluoropolymer" Then
                    ' This reassignment changes strExtrusionExtSash for the rest of the function.
                    ' The door, anodized, sash-multiplier and corner-section checks below see
                    ' "K-Kron2" rather than "70% Fluoropolymer".
                    If strExtrusionExtSash = "70% Fluoropolymer" And CommonConstants.PK_LookupAttribute(oWindow, "448", ExtSashColor, "-", "-") = "True" And
                       dgrille.DisplayName = "True Divided Lites" Then
                        strExtrusionExtSash = "K-Kron2"
                    End If
                    Dim dSashFinishMultiplier As Single = oWindow.LookupPricingAttr(strExtrusionExtSash, "31", "-", "-", ipb)
                    ExteriorFinishPriceSashExtrusions = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashExtrusions * dSashFinishMultiplier, 0.05, 2)
                End If
                If ExteriorFinishPriceSashExtrusions <> 0 And strExtrusionExtSash = "Anodized" Then
                    Dim dSashAnodizedMultiplier As Single = DataAccess.LookupPricingAttr("Exterior Finish Multiplier - Anodized 2017", "0", dDHingeing, "", ipb)
                    Dim dSashAnodizedPrice As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashExtrusions * dSashAnodizedMultiplier, 0.05, 2)
                    ExteriorFinishPriceSashExtrusions = dSashAnodizedPrice
                    If ExtColor = "Champagne" Or ExtColor = "Auburn" Or ExtSashColor = "Auburn" Or ExtSashColor = "Champagne" Then
                        Dim dSashColorMultiplier As Single = oWindow.LookupPricingAttr(ExtSashColor, "22", "-", "-", ipb)
                        ExteriorFinishPriceSashExtrusions = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashExtrusions * dSashColorMultiplier, 0.05, 2)
                    End If
                End If

            End If

            'Sliding doors
            If IsSlidingDoorProduct Then
                ' Uniform-finish sliding doors: an Ultra door whose sash key, frame key and
                ' nonempty casing finish all match, or a Heritage door whose frame and sash
                ' finishes match. Door finish is priced as a frame part plus a panel part.
                If (oWindow.SeriesName = "Ultra Series" And FinishForSWLogicB = FinishForSSLogicB And
                    (sExteriorCasingFinishExtrusion = FinishForSSLogicB And sExteriorCasingFinishExtrusion <> "")) Or
                   (oWindow.SeriesName = "Heritage Series" And sExteriorFrameFinishExtrusion = strExtrusionExtSash) Then

                    ' The panel count is a Single, and with Option Strict Off VB converts "1" and
                    ' "2" to numbers for the comparison. Counts of 1 or 2 with standard stiles
                    ' price the whole frame length plus one panel price per panel.
                    If (dNumberOfPanelWide = "1" Or dNumberOfPanelWide = "2") And IsStandardPanelStyle Then
                        Dim dDoorFrameRateA As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                        Dim dDoorPanelRateA As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "464", "-", "-", ipb)
                        ' The frame price and one panel price are each rounded with step 1, and
                        ' then the panel price is multiplied by the count. A 19.2 ft frame at 3
                        ' and a 16.5 ft panel at 2 give 57.6 and 33.0 before rounding, with the
                        ' panel part doubled for 2 panels.
                        Dim dDoorPriceA As Single = SharedLibrary.MathHelpers.Round(dDoorFramePerFt * dDoorFrameRateA, 1, 2) +
                                                    SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dDoorPanelRateA, 1, 2) * dNumberOfPanelWide
                        ExteriorFinishPriceTotal = dDoorPriceA
                    ElseIf (dNumberOfPanelWide = "3" Or dNumberOfPanelWide = "4") And IsStandardPanelStyle And Hinging <> "AFA" Then
                        Dim dDoorFrameRateB As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                        Dim dDoorPanelRateB As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "464", "-", "-", ipb)
                        Dim dDoorPriceB As Single = SharedLibrary.MathHelpers.Round(dDoorFrameSection1PerFt * dDoorFrameRateB, 1, 2) +
                                                    SharedLibrary.MathHelpers.Round(dDoorFrameSection2PerFt * dDoorFrameRateB, 1, 2) +
                                                    SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dDoorPanelRateB, 1, 2) * dNumberOfPanelWide
                        ExteriorFinishPriceTotal = dDoorPriceB
                    ElseIf dNumberOfPanelWide = "3" And IsStandardPanelStyle And Hinging = "AFA" Then
                        Dim dDoorFrameRateC As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                        Dim dDoorPanelRateC As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "464", "-", "-", ipb)
                        Dim dDoorPriceC As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceWidthAndDoubleHeight * dDoorFrameRateC, 1, 2) +
                                                    SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashLength * dDoorPanelRateC, 1, 2)
                        ExteriorFinishPriceTotal = dDoorPriceC
                    ElseIf (dNumberOfPanelWide = "1" Or dNumberOfPanelWide = "2") And (IsWideSash Or (Not IsWideSash And Not IsStandardPanelStyle)) Then
                        Dim dDoorFrameRateD As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                        Dim dDoorPanelRateD As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "465", "-", "Ext", ipb)
                        Dim dDoorPriceD As Single = SharedLibrary.MathHelpers.Round(dDoorFramePerFt * dDoorFrameRateD, 1, 2) +
                                                    SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dDoorPanelRateD, 1, 2) * dNumberOfPanelWide
                        ExteriorFinishPriceTotal = dDoorPriceD
                    ElseIf (dNumberOfPanelWide = "3" Or dNumberOfPanelWide = "4") And (IsWideSash Or (Not IsWideSash And Not IsStandardPanelStyle)) And Hinging <> "AFA" Then
                        Dim dDoorFrameRateE As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                        Dim dDoorPanelRateE As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "465", "-", "Ext", ipb)
                        Dim dDoorPriceE As Single = SharedLibrary.MathHelpers.Round(dDoorFrameSection1PerFt * dDoorFrameRateE, 1, 2) +
                                                    SharedLibrary.MathHelpers.Round(dDoorFrameSection2PerFt * dDoorFrameRateE, 1, 2) +
                                                    SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dDoorPanelRateE, 1, 2) * dNumberOfPanelWide
                        ExteriorFinishPriceTotal = dDoorPriceE
                    ElseIf dNumberOfPanelWide = "3" And (IsWideSash Or (Not IsWideSash And Not IsStandardPanelStyle)) And Hinging = "AFA" Then
                        Dim dDoorFrameRateF As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                        Dim dDoorPanelRateF As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "465", "-", "Ext", ipb)
                        Dim dDoorPriceF As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceWidthAndDoubleHeight * dDoorFrameRateF, 1, 2) +
                                                    SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashLength * dDoorPanelRateF, 1, 2)
                        ExteriorFinishPriceTotal = dDoorPriceF
                    ElseIf (dNumberOfPanelWide = "1" Or dNumberOfPanelWide = "2") And StylePanel.Contains("Custom Panel Style") Then
                        Dim dDoorFrameRateG As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                        ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(dDoorFramePerFt * dDoorFrameRateG, 1, 2)
                    ElseIf (dNumberOfPanelWide = "3" Or dNumberOfPanelWide = "4") And StylePanel.Contains("Custom Panel Style") And Hinging <> "AFA" Then
                        Dim dDoorFrameRateH As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                        ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(dDoorFrameSection1PerFt * dDoorFrameRateH, 1, 2) +
                                                   SharedLibrary.MathHelpers.Round(dDoorFrameSection2PerFt * dDoorFrameRateH, 1, 2)
                    ElseIf dNumberOfPanelWide = "3" And StylePanel.Contains("Custom Panel Style") And Hinging = "AFA" Then
                        Dim dDoorFrameRateI As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                        ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceWidthAndDoubleHeight * dDoorFrameRateI, 1, 2)
                    ElseIf IsFoldingWindowProduct And StylePanel = "Full Lite" Then
                        Dim dDoorPanelRateJ As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "464", "-", "-", ipb)
                        Dim dDoorPriceJ As Single = SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dDoorPanelRateJ, 1, 2) * dNumberOfPanelWide
                        ExteriorFinishPriceTotal = dDoorPriceJ
                    End If

                ElseIf ((IsSlidingDoorProduct And (sWindowPanelSerie = "Garden-Aire" Or
                                                   ((sWindowPanelSerie = "Complementary Forgent - Wood" Or IsVistaLuxeProduct) And IsSlidingDoorProduct))) Or
                        IsFoldingWindowProduct) And
                       (FinishForSWLogicB <> FinishForSSLogicB Or sExteriorCasingFinishExtrusion <> FinishForSSLogicB) Then

                    ' Mixed-finish sliding doors put the frame price into
                    ' ExteriorFinishPriceSashExtrusions, not the total. 70% Fluoropolymer frames
                    ' whose color fails the attribute "448" test, and folding windows, get no
                    ' frame charge.
                    If Not (FinishForSSLogicB = "70% Fluoropolymer" And CommonConstants.PK_LookupAttribute(oWindow, "448", ExtFrameColor, "-", "-") <> "True") And
                       Not IsFoldingWindowProduct Then
                        If dNumberOfPanelWide = "1" Or dNumberOfPanelWide = "2" Then
                            Dim dMixedFrameRateA As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                            Dim dMixedFramePriceA As Single = SharedLibrary.MathHelpers.Round(dDoorFramePerFt * dMixedFrameRateA, 1, 2)
                            ExteriorFinishPriceSashExtrusions = dMixedFramePriceA
                        ElseIf (dNumberOfPanelWide = "3" Or dNumberOfPanelWide = "4") And Hinging <> "AFA" Then
                            Dim dMixedFrameRateB As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                            Dim dMixedFramePriceB As Single = SharedLibrary.MathHelpers.Round(dDoorFrameSection1PerFt * dMixedFrameRateB, 1, 2) +
                                                              SharedLibrary.MathHelpers.Round(dDoorFrameSection2PerFt * dMixedFrameRateB, 1, 2)
                            ExteriorFinishPriceSashExtrusions = dMixedFramePriceB
                        ElseIf dNumberOfPanelWide = "3" And Hinging = "AFA" Then
                            Dim dMixedFrameRateC As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                            Dim dMixedFramePriceC As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceWidthAndDoubleHeight * dMixedFrameRateC, 1, 2)
                            ExteriorFinishPriceSashExtrusions = dMixedFramePriceC
                        End If
                    End If

                    ' The panel part is charged unless standard-stile panels are Primed Latex or
                    ' other panels are Unfinished. Folding windows always reach the panel choice.
                    If (strExtrusionExtSash <> "Primed Latex" And IsStandardPanelStyle) Or
                       (strExtrusionExtSash <> "Unfinished" And (IsWideSash Or (Not IsWideSash And Not IsStandardPanelStyle))) Or
                       IsFoldingWindowProduct Then

                        ' Each layout pairs a panel-rate attribute, "464" for standard stiles or
                        ' "465" with "Ext" otherwise, with a length: the panel perimeter times the
                        ' count, or for AFA the sliding sash length once.
                        If Not (oWindow.SeriesName = "Ultra Series" And LPSashMaterial = "Wood") And IsStandardPanelStyle And Hinging <> "AFA" Then
                            Dim dMixedPanelRateA As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "464", "-", "-", ipb)
                            Dim dMixedPanelPriceA As Single = SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dMixedPanelRateA, 1, 2) * dNumberOfPanelWide
                            ExteriorFinishPriceTotal = dMixedPanelPriceA
                        ElseIf Not (oWindow.SeriesName = "Ultra Series" And LPSashMaterial = "Wood") And IsStandardPanelStyle And Hinging = "AFA" Then
                            Dim dMixedPanelRateB As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "464", "-", "-", ipb)
                            Dim dMixedPanelPriceB As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashLength * dMixedPanelRateB, 1, 2)
                            ExteriorFinishPriceTotal = dMixedPanelPriceB
                        ElseIf Not (oWindow.SeriesName = "Ultra Series" And LPSashMaterial = "Wood") And
                               (IsWideSash Or (Not IsWideSash And Not IsStandardPanelStyle)) And Hinging <> "AFA" Then
                            Dim dMixedPanelRateC As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "465", "-", "Ext", ipb)
                            Dim dMixedPanelPriceC As Single = SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dMixedPanelRateC, 1, 2) * dNumberOfPanelWide
                            ExteriorFinishPriceTotal = dMixedPanelPriceC
                        ElseIf Not (oWindow.SeriesName = "Ultra Series" And LPSashMaterial = "Wood") And
                               (IsWideSash Or (Not IsWideSash And Not IsStandardPanelStyle)) And Hinging = "AFA" Then
                            Dim dMixedPanelRateD As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "465", "-", "Ext", ipb)
                            Dim dMixedPanelPriceD As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashLength * dMixedPanelRateD, 1, 2)
                            ExteriorFinishPriceTotal = dMixedPanelPriceD
                        ElseIf oWindow.SeriesName = "Ultra Series" And LPSashMaterial = "Wood" Then
                            If IsStandardPanelStyle And strExtrusionExtSash <> "Primed Latex" And Hinging <> "AFA" Then
                                Dim dMixedPanelRateE As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "464", "-", "-", ipb)
                                Dim dMixedPanelPriceE As Single = SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dMixedPanelRateE, 1, 2) * dNumberOfPanelWide
                                ExteriorFinishPriceTotal = dMixedPanelPriceE
                            ElseIf IsStandardPanelStyle And strExtrusionExtSash <> "Primed Latex" And Hinging = "AFA" Then
                                Dim dMixedPanelRateF As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "464", "-", "-", ipb)
                                Dim dMixedPanelPriceF As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashLength * dMixedPanelRateF, 1, 2)
                                ExteriorFinishPriceTotal = dMixedPanelPriceF
                            ElseIf (IsWideSash Or (Not IsWideSash And Not IsStandardPanelStyle)) And strExtrusionExtSash <> "Unfinished" And Hinging <> "AFA" Then
                                Dim dMixedPanelRateG As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "465", "-", "Ext", ipb)
                                Dim dMixedPanelPriceG As Single = SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dMixedPanelRateG, 1, 2) * dNumberOfPanelWide
                                ExteriorFinishPriceTotal = dMixedPanelPriceG
                            ElseIf (IsWideSash Or (Not IsWideSash And Not IsStandardPanelStyle)) And strExtrusionExtSash <> "Unfinished" And Hinging = "AFA" Then
                                Dim dMixedPanelRateH As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "465", "-", "Ext", ipb)
                                Dim dMixedPanelPriceH As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashLength * dMixedPanelRateH, 1, 2)
                                ExteriorFinishPriceTotal = dMixedPanelPriceH
                            End If
                        ElseIf IsFoldingWindowProduct Then
                            Dim dMixedPanelRateI As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "464", "-", "-", ipb)
                            Dim dMixedPanelPriceI As Single = SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dMixedPanelRateI, 1, 2) * dNumberOfPanelWide
                            ExteriorFinishPriceTotal = dMixedPanelPriceI
                        End If
                    End If
                End If
            End If

            'Exterior, folding, multi slide and pivot doors
            If IsExteriorDoor Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Or IsPivotDoor Then
                ' Anodized color priority: the general color when all colors match, then Champagne
                ' on any part, then the color of whichever of sash, frame or casing is Anodized,
                ' in that order.
                If MatchAllExtColors = "Yes" Then
                    sAnodizedColor = ExtColor
                ElseIf ExtSashColor = "Champagne" Or ExtFrameColor = "Champagne" Or strExtAccessoryColor = "Champagne" Then
                    sAnodizedColor = "Champagne"
                ElseIf strExtrusionExtSash = "Anodized" Then
                    sAnodizedColor = ExtSashColor
                ElseIf sExteriorFrameFinishExtrusion = "Anodized" Then
                    sAnodizedColor = ExtFrameColor
                ElseIf sExteriorCasingFinishExtrusion = "Anodized" Then
                    sAnodizedColor = strExtAccessoryColor
                End If
                ' Fiberglass panels get a type from hinging or panel count. Three or more panels
                ' without SDLT hinging leave the type "".
                If LPSashMaterial = "Fiberglass" Then
                    If Hinging = "SDLT" Then
                        sDoorPanelType = "SDLT"
                    ElseIf dNumberOfPanelWide = "1" Then
                        sDoorPanelType = "SDOOR"
                    ElseIf dNumberOfPanelWide = "2" Then
                        sDoorPanelType = "DDOOR"
                    End If
                End If
                ' The panel finish price is the per-panel perimeter price at attribute "465" times
                ' the panel count. It is skipped for direct-set sidelites, and it can be replaced
                ' by the painted-panel price below.
                If ((Not (strExtrusionExtSash = "Unfinished" Or strExtrusionExtSash = "70% Fluoropolymer" Or sExteriorFinishType = "70% Fluoropolymer" Or
                          sExteriorFinishType = "Mica 70% Fluoropolymer") And
                     ((StylePanel = "Full Lite" Or (LPSashMaterial = "Fiberglass" And StylePanel <> "ASL-DS")) And sWindowPanelSerie <> "Craftsman")) Or
                    CommonConstants.PK_LookupAttribute(oWindow, "448", ExtSashColor, "-", "-") = "True" Or
                    sExteriorFinishType = "Mica 70% Fluoropolymer") And Not SideliteOperation.Contains("Direct Set") Then
                    Dim dPanelFinishRate As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "465", "-", "Ext", ipb)
                    Dim dPanelFinishPrice As Single = SharedLibrary.MathHelpers.Round(dDoorPanelPerFt * dPanelFinishRate, 1, 2) * dNumberOfPanelWide
                    ExteriorFinishPriceTotal = dPanelFinishPrice
                End If
                ' The frame is charged on three sides of the rough opening at attribute "466" into
                ' ExteriorFinishPriceSashExtrusions. Multi-slide systems add the track cover
                ' length at the same rate.
                If (oWindow.SeriesName = "Heritage Series" And ((ChangeSpeciesFrame = "Leave All Pine" Or ChangeSpeciesFrame = "Visible Interior") And sExteriorFrameFinishExtrusion <> "Primed Latex")) Or
                   (ChangeSpeciesFrame = "Visible Interior and Exterior" And sExteriorFrameFinishExtrusion <> "Unfinished") Or
                   (sWindowPanelSerie = "Craftsman" And sExteriorWoodSpecies <> "Pine" And sExteriorFrameFinishExtrusion <> "Unfinished") Or
                   (sWindowPanelSerie = "Craftsman" And sChangeWoodSpecies <> "Visible Interior and Exterior" And sExteriorFrameFinishExtrusion <> "Primed Latex") Or
                   (oWindow.SeriesName = "Heritage Series" And LPSashMaterial = "Fiberglass" And sChangeWoodSpecies = "Leave All Pine" And sExteriorFrameFinishExtrusion <> "Primed Latex") Or
                   (oWindow.SeriesName = "Heritage Series" And LPSashMaterial = "Fiberglass" And sChangeWoodSpecies = "Visible Interior and Exterior" And sExteriorFrameFinishExtrusion <> "Unfinished") Or
                   ((oWindow.SeriesName = "Ultra Series" And sExteriorFrameFinishExtrusion = "Anodized") Or
                    (sExteriorFrameFinishExtrusion = "70% Fluoropolymer" And
                     (CommonConstants.PK_LookupAttribute(oWindow, "448", ExtColor, "-", "-") = "True" Or CommonConstants.PK_LookupAttribute(oWindow, "448", ExtFrameColor, "-", "-") = "True")) Or
                    sExteriorFrameFinishExtrusion = "Mica 70% Fluoropolymer") Or
                   (oWindow.SeriesName = "Heritage Series" And LPSashMaterial = "Fiberglass" And sChangeWoodSpecies = "Visible Interior" And sExteriorFrameFinishExtrusion <> "Unfinished") Or
                   (ChangeSpeciesFrame = "Specify" And Not sExteriorWoodSpecies.Contains("Pine") And sExteriorFrameFinishExtrusion <> "Unfinished") Then
                    Dim dRoughOpeningFinishRate As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                    Dim dRoughOpeningFinishPrice As Single = SharedLibrary.MathHelpers.Round(dRoughOpeningPerFt3Sides * dRoughOpeningFinishRate, 1, 2)
                    ExteriorFinishPriceSashExtrusions = dRoughOpeningFinishPrice
                    If IsMultiSlideSystem Then
                        dRoughOpeningFinishPrice = SharedLibrary.MathHelpers.Round(dWidthMull * dRoughOpeningFinishRate, 1, 2)
                        ExteriorFinishPriceSashExtrusions += dRoughOpeningFinishPrice
                    End If
                End If
                If ((StylePanel <> "Full Lite" And Not StylePanel.Contains("Custom Panel Style")) Or (sWindowPanelSerie = "Craftsman" And StylePanel <> "Full Lite")) And
                   (strExtrusionExtSash = "KP2 Primed" Or strExtrusionExtSash = "Anodized" Or strExtrusionExtSash = "Colored Prefinish" Or FinishForSWLogicB = "K-Kron2" Or
                    (strExtrusionExtSash.Contains("70% Fluoropolymer") And CommonConstants.PK_LookupAttribute(oWindow, "448", ExtSashColor, "-", "-") = "True") Or
                    strExtrusionExtSash = "Primed Latex" Or strExtrusionExtSash = "Double Coat Clear" Or strExtrusionExtSash = "Stain with Double Coat Sealer") And
                   LPSashMaterial <> "Fiberglass" And Not LPSashMaterial.Contains("Steel") Then
                    If Hinging <> "SDLT" Then
                        ' The panel-height key picks the table row: panels taller than 96 use
                        ' "999", and all others use "96". A 97-high panel takes "999", while
                        ' exactly 96 takes "96".
                        If dExtHeightOfBSWithSpokes > 96 Then
                            sPanelHeightKey = "999"
                        Else
                            sPanelHeightKey = "96"
                        End If
                        ' Eight-panel styles use attribute "467" without a height key, and SDLT
                        ' hinging uses attribute "11" with the height key.
                        If StylePanel <> "8 Panels" Then
                            Dim dPanelPriceStd As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "9", sPanelHeightKey, "Ext", ipb)
                            ExteriorFinishPriceTotal = dPanelPriceStd
                        ElseIf StylePanel = "8 Panels" Then
                            Dim dPanelPrice8Panel As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "467", "-", "-", ipb)
                            ExteriorFinishPriceTotal = dPanelPrice8Panel
                        End If
                    ElseIf Hinging = "SDLT" Then
                        If dExtHeightOfBSWithSpokes > 96 Then
                            sPanelHeightKey = "999"
                        Else
                            sPanelHeightKey = "96"
                        End If
                        Dim dPanelPriceSDLT As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "11", sPanelHeightKey, "Ext", ipb)
                        ExteriorFinishPriceTotal = dPanelPriceSDLT
                    End If
                    ' The table price is for one panel, so it is multiplied by the panel count
                    ' here. With a count of 0 the total becomes 0.
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal * dNumberOfPanelWide, 0.05, 2)
                End If
            End If

            'Lift and slide
            If IsLiftAndSlideProduct Then
                ' Lift-and-slide doors replace the total with three sides of the rough opening at
                ' the frame rate plus the glass-based sash length times the panel count at the
                ' panel rate, rounded together to a 0.05 step.
                Dim dLiftSlideFrameRate As Single = oWindow.LookupPricingAttr(FinishForSSLogicB, "466", "-", "-", ipb)
                Dim dLiftSlidePanelRate As Single = oWindow.LookupPricingAttr(FinishForSWLogicB, "464", "-", "-", ipb)
                ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(dRoughOpeningPerFt3Sides * dLiftSlideFrameRate + ExteriorFinishPriceSashLength * dLiftSlidePanelRate * dNumberOfPanelWide, 0.05, 2)
            End If

            'Anodized multipliers
            If (IsDoor And (sExteriorFrameFinishExtrusion = "Anodized" Or strExtrusionExtSash = "Anodized" Or sExteriorCasingFinishExtrusion = "Anodized")) Or
               (IsWindow And (MatchAllExtColors = "Yes" Or FrameType.Contains("Direct Set") Or IsVistaLuxeDirectSet)) Then
                If MatchAllExtColors = "Yes" Then
                    sAnodizedColor = ExtColor
                ElseIf ExtSashColor = "Champagne" Or ExtFrameColor = "Champagne" Or strExtAccessoryColor = "Champagne" Then
                    sAnodizedColor = "Champagne"
                ElseIf strExtrusionExtSash = "Anodized" Then
                    sAnodizedColor = ExtSashColor
                ElseIf sExteriorFrameFinishExtrusion = "Anodized" Then
                    sAnodizedColor = ExtFrameColor
                ElseIf sExteriorCasingFinishExtrusion = "Anodized" Then
                    sAnodizedColor = strExtAccessoryColor
                End If
                ' Anodized frame or sash on non-fiberglass units multiplies the total by the
                ' anodized table value. The color multiplier then applies for Champagne, Auburn or
                ' any color passing the attribute "448" test.
                If ExteriorFinishPriceTotal <> 0 And LPSashMaterial <> "Fiberglass" And (strExtrusionExtSash = "Anodized" Or sExteriorFrameFinishExtrusion = "Anodized") Then
                    Dim dAnodizedMultiplierDoor As Single = DataAccess.LookupPricingAttr("Exterior Finish Multiplier - Anodized 2017", "0", dDHingeing, "", ipb)
                    Dim dAnodizedPriceDoor As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal * dAnodizedMultiplierDoor, 0.05, 2)
                    ExteriorFinishPriceTotal = dAnodizedPriceDoor
                    If sAnodizedColor = "Champagne" Or sAnodizedColor = "Auburn" Or CommonConstants.PK_LookupAttribute(oWindow, "448", sAnodizedColor, "-", "-") = "True" Then
                        Dim dAnodizedColorMultiplierDoor As Single = oWindow.LookupPricingAttr(sAnodizedColor, "22", "-", "-", ipb)
                        dAnodizedPriceDoor = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal * dAnodizedColorMultiplierDoor, 0.05, 2)
                        ExteriorFinishPriceTotal = dAnodizedPriceDoor
                    End If
                End If
                ' The frame amount in ExteriorFinishPriceSashExtrusions gets the same anodized and
                ' color multipliers, but only when the frame finish itself is Anodized.
                If ExteriorFinishPriceSashExtrusions <> 0 And sExteriorFrameFinishExtrusion = "Anodized" Then
                    Dim dAnodizedMultiplierFrame As Single = DataAccess.LookupPricingAttr("Exterior Finish Multiplier - Anodized 2017", "0", dDHingeing, "", ipb)
                    Dim dAnodizedPriceFrame As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashExtrusions * dAnodizedMultiplierFrame, 0.05, 2)
                    ExteriorFinishPriceSashExtrusions = dAnodizedPriceFrame
                    If sAnodizedColor = "Champagne" Or sAnodizedColor = "Auburn" Or CommonConstants.PK_LookupAttribute(oWindow, "448", sAnodizedColor, "-", "-") = "True" Then
                        Dim dAnodizedColorMultiplierFrame As Single = oWindow.LookupPricingAttr(sAnodizedColor, "22", "-", "-", ipb)
                        dAnodizedPriceFrame = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashExtrusions * dAnodizedColorMultiplierFrame, 0.05, 2)
                        ExteriorFinishPriceSashExtrusions = dAnodizedPriceFrame
                    End If
                End If
            End If

            'Finish multipliers
            If ((strExtrusionExtSash = "K-Kron2" Or strExtrusionExtSash.Contains("70% Fluoropolymer")) And MatchAllExtColors = "Yes") AndAlso
               (((CommonConstants.PK_LookupAttribute(oWindow, "448", ExtFrameColor, "-", "-") = "True" Or CommonConstants.PK_LookupAttribute(oWindow, "448", ExtSashColor, "-", "-") = "True" Or
                  strExtrusionExtSash = "Mica 70% Fluoropolymer") And Not (IsExteriorDoor Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Or IsPivotDoor)) Or
                ((IsExteriorDoor Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Or IsPivotDoor) And
                 (CommonConstants.PK_LookupAttribute(oWindow, "448", ExtSashColor, "-", "-") = "True" Or strExtrusionExtSash = "Mica 70% Fluoropolymer"))) Then
                ' Sash multiplier: a K-Kron2 or 70% Fluoropolymer sash with matched colors
                ' multiplies the total by the attribute "31" value. Windows need the attribute
                ' "448" test on either color, and doors need it on the sash color, with Mica
                ' passing in both cases.
                sMultiplierFinish = strExtrusionExtSash
                If ((strExtrusionExtSash.Contains("70% Fluoropolymer") And CommonConstants.PK_LookupAttribute(oWindow, "448", ExtSashColor, "-", "-") = "True") Or
                    strExtrusionExtSash = "Mica 70% Fluoropolymer") And dgrille.DisplayName = "True Divided Lites" Then
                    sMultiplierFinish = "K-Kron2"
                End If
                ' Branches that cleared ApplyFinishMultiplier skip this step, though
                ' sMultiplierFinish is still set.
                If ApplyFinishMultiplier Then
                    Dim dSashMultiplier As Single = oWindow.LookupPricingAttr(sMultiplierFinish, "31", "-", "-", ipb)
                    Dim dSashMultipliedPrice As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal * dSashMultiplier, 0.05, 2)
                    ExteriorFinishPriceTotal = dSashMultipliedPrice
                End If
            End If
            ' Frame multiplier: the same test on the frame finish multiplies
            ' ExteriorFinishPriceSashExtrusions, which holds the frame amount, rather than the
            ' total.
            If ((sExteriorFrameFinishExtrusion = "K-Kron2" Or sExteriorFrameFinishExtrusion.Contains("70% Fluoropolymer")) And MatchAllExtColors = "Yes") AndAlso
               (((CommonConstants.PK_LookupAttribute(oWindow, "448", ExtFrameColor, "-", "-") = "True" Or CommonConstants.PK_LookupAttribute(oWindow, "448", ExtSashColor, "-", "-") = "True" Or
                  sExteriorFrameFinishExtrusion = "Mica 70% Fluoropolymer") And Not (IsExteriorDoor Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Or IsPivotDoor)) Or
                ((IsExteriorDoor Or IsFoldingDoorOrWindowTransomProduct Or IsMultiSlideSystem Or IsPivotDoor) And
                 (CommonConstants.PK_LookupAttribute(oWindow, "448", ExtFrameColor, "-", "-") = "True" Or sExteriorFrameFinishExtrusion = "Mica 70% Fluoropolymer"))) Then
                sMultiplierFinish = sExteriorFrameFinishExtrusion
                If ApplyFinishMultiplier Then
                    Dim dFrameMultiplier As Single = oWindow.LookupPricingAttr(sMultiplierFinish, "31", "-", "-", ipb)
                    Dim dFrameMultipliedPrice As Single = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceSashExtrusions * dFrameMultiplier, 0.05, 2)
                    ExteriorFinishPriceSashExtrusions = dFrameMultipliedPrice
                End If
            End If

            'Stained fiberglass panels
            If IsNewKDoorUnit And LPSashMaterial = "Fiberglass" And strExtrusionExtSash = "Stained" Then
                ' New fiberglass door panels with a Stained sash replace the total with a stain
                ' price divided by the root's attribute "635" discount. A 90 price with a 0.6
                ' discount gives 150, so that discount must be nonzero.
                If (IsCompleteUnit Or IsLooseSash) And sDoorPanelType <> "SDLT" Then
                    Dim dPanelStainPrice As Single = oWindow.LookupPricingAttr("Panel Stain", "637", "-", "-", ipb)
                    Dim dPanelStainDiscount As Single = Oe_AlumNonDimWindow.LookupPricingAttr("Discount", "635", "-", "-", ipb)
                    ExteriorFinishPriceTotal = dPanelStainPrice / dPanelStainDiscount
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 1, 2)
                ElseIf (IsCompleteUnit Or IsLooseSash) And sDoorPanelType = "SDLT" Then
                    Dim dSLPanelStainPrice As Single = oWindow.LookupPricingAttr("SL Panel Stain", "637", "-", "-", ipb)
                    Dim dSLPanelStainDiscount As Single = Oe_AlumNonDimWindow.LookupPricingAttr("Discount", "635", "-", "-", ipb)
                    ExteriorFinishPriceTotal = dSLPanelStainPrice / dSLPanelStainDiscount
                    ExteriorFinishPriceTotal = SharedLibrary.MathHelpers.Round(ExteriorFinishPriceTotal, 1, 2)
                End If
                ' The stain price is per panel, so counts above 1 multiply it. A count of 0 or 1
                ' leaves it unchanged.
                If dNumberOfPanelWide > 1 Then
                    ExteriorFinishPriceTotal *= dNumberOfPanelWide
                End If
            ElseIf LPSashMaterial = "Fiberglass" AndAlso strExtrusionExtSash = "Stained" Then
                ' Other stained fiberglass doors multiply whatever total remains by the "DOUBLE"
                ' attribute "37" value, without rounding.
                Dim dDoubleStainMultiplier As Single = oWindow.LookupPricingAttr("DOUBLE", "37", "-", "-", ipb)
                ExteriorFinishPriceTotal *= dDoubleStainMultiplier
            End If

            'Corner sections
            If IsExteriorDoor And CornerSection Then
                ' Exterior-door corner sections discard every amount computed above and are priced
                ' only from attribute "636": K-Kron2 or Stained, plus Anodized or Mica frames.
                ExteriorFinishPriceTotal = 0
                ExteriorFinishPriceSashExtrusions = 0
                ExteriorFinishPriceMullExt1 = 0
                If strExtrusionExtSash = "K-Kron2" Or sExteriorFrameFinishExtrusion = "K-Kron2" Or strExtrusionExtSash = "Stained" Then
                    ExteriorFinishPriceTotal = oWindow.LookupPricingAttr("KKron", "636", "-", "-", ipb)
                End If
                If sExteriorFrameFinishExtrusion = "Anodized" Or sExteriorFrameFinishExtrusion.Contains("Mica") Then
                    ExteriorFinishPriceTotal += oWindow.LookupPricingAttr("Anodized", "636", "-", "-", ipb)
                End If
            End If

            'Head track finish
            If IsFoldingDoorOrWindowTransomProduct And (strExtHeadTrack = "Anodized" Or strExtHeadTrack.Contains("Mica") Or strExtHeadTrack = "70% Fluoropolymer") Then
                ' The head track key is K-Kron2 for 70% Fluoropolymer and Anodized for Anodized.
                If strExtHeadTrack.Contains("70%") Then
                    sMultiplierFinish = "K-Kron2"
                ElseIf strExtHeadTrack = "Anodized" Then
                    sMultiplierFinish = "Anodized"
                End If
                Dim dHeadTrackRate As Single = oWindow.LookupPricingAttr(sMultiplierFinish, "466", "-", "-", ipb)
                ' The head track is charged along the exterior width. A 120-wide unit at a rate of
                ' 3 gives 10 ft * 3 = 30.
                Dim dHeadTrackPrice As Single = SharedLibrary.MathHelpers.Round(iExtWidthOfBSWithoutSpokes / 12 * dHeadTrackRate, 0.05, 2)
                Dim dHeadTrackFluoroPrice As Single = 0
                If strExtHeadTrack.Contains("Mica") Then
                    Dim dHeadTrackMicaMultiplier As Single = oWindow.LookupPricingAttr(strExtHeadTrack, "31", "-", "-", ipb)
                    ' Mica adds its multiplied price to the base, so a 30 base at 0.5 becomes 30 +
                    ' 15 = 45.
                    dHeadTrackPrice = dHeadTrackPrice + SharedLibrary.MathHelpers.Round(dHeadTrackPrice * dHeadTrackMicaMultiplier, 0.05, 2)
                ElseIf strExtHeadTrack = "Anodized" Then
                    ' Anodized keeps a copy of the base price, applies the anodized multiplier and
                    ' Champagne or Auburn color multipliers to the main price, and prices the copy
                    ' with the 70% Fluoropolymer multiplier. Both results are added, so a 30 base
                    ' at 1.2 and 1.5 gives 36 + 45 = 81.
                    dHeadTrackFluoroPrice = dHeadTrackPrice
                    Dim dHeadTrackAnodizedMultiplier As Single = DataAccess.LookupPricingAttr("Exterior Finish Multiplier - Anodized 2017", "0", dDHingeing, "", ipb)
                    dHeadTrackPrice = SharedLibrary.MathHelpers.Round(dHeadTrackPrice * dHeadTrackAnodizedMultiplier, 0.05, 2)
                    If sExtHeadTrackColor = "Champagne" Or sExtHeadTrackColor = "Auburn" Then
                        Dim dHeadTrackColorMultiplier As Single = oWindow.LookupPricingAttr(sExtHeadTrackColor, "22", "-", "-", ipb)
                        dHeadTrackPrice = SharedLibrary.MathHelpers.Round(dHeadTrackPrice * dHeadTrackColorMultiplier, 0.05, 2)
                    End If
                    Dim dHeadTrackFluoroMultiplier As Single = oWindow.LookupPricingAttr("70% Fluoropolymer", "31", "-", "-", ipb)
                    dHeadTrackFluoroPrice = SharedLibrary.MathHelpers.Round(dHeadTrackFluoroPrice * dHeadTrackFluoroMultiplier, 0.05, 2)
                End If
                ' For Mica and 70% Fluoropolymer tracks the copy is 0, so only the main price is
                ' added to the frame amount.
                dHeadTrackFluoroPrice += dHeadTrackPrice
                ExteriorFinishPriceSashExtrusions += dHeadTrackFluoroPrice
            End If

            'Sterling extrusions
            If oWindow.SeriesName = "Heritage Series" And (IsDoubleHungProduct Or IsSingleHungProduct Or IsSingleHungBay) And sWindowPanelSerie.Contains("Sterling") And
               (strSterlingFrameExtrusion = "Anodized" Or strSterlingFrameExtrusion.Contains("Mica") Or strSterlingSashExtrusion = "Anodized" Or strSterlingSashExtrusion.Contains("Mica")) Then
                ' Heritage Sterling hung windows with anodized or Mica Sterling extrusions add 40
                ' percent of the K-Kron2 attribute "38" rate over the cut length. A 16 ft cut
                ' length at 5 adds 32.
                sMultiplierFinish = "K-Kron2"
                Dim dSterlingPrice As Single = 0
                Dim dSterlingRate As Single = oWindow.LookupPricingAttr(sMultiplierFinish, "38", "-", "-", ipb)
                dSterlingPrice = ExteriorFinishPriceCutLength * dSterlingRate
                dSterlingPrice = SharedLibrary.MathHelpers.Round(dSterlingPrice * 0.4, 0.05, 2)
                ExteriorFinishPriceTotal += dSterlingPrice
            End If
        End If

        ' French casements double only the total and not the frame amount. This runs after the
        ' pricing gate, so units not flagged for exterior pricing stay at 0.
        If IsFrenchCasement Or IsInswingFrenchCasement Then
            ExteriorFinishPriceTotal *= 2
        End If

        'Fingerjoint sill nosing
        clsSMGWrapping = Oe_AlumNonDimWindow.ParentWrapping
        ' The fingerjoint answers come from the root, while the sill nosing answer comes from the
        ' root's parent wrapping.
        dSillNosingFingerjointPrice = 0
        Dim FingerJoint As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Fingerjoints", True, "")
        Dim SillNosingSelect As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Oe_AlumNonDimWindow, "Species-Finish-Color", "Fingerjoint Sill Nosing", True, "")
        Dim SillNosingSelection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(clsSMGWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
        IsBowBay = CSSharedFunctions.CC_IsBowBay(Oe_AlumNonDimWindow)
        dOverallBSWidth = CSSharedFunctions.CustomValue("GetOverallBSWidth", oCommon, Oe_AlumNonDimWindow)
        dMullBoxWidth = CSSharedFunctions.CustomValue("CalculateSMGMullBoxWidth", oCommon, Oe_AlumNonDimWindow)
        ' The question object comes from oWindow, not the root. The group and the question must
        ' both exist, because Visible is read without a Nothing check.
        QGpFingerjointSillNo = oWindow.QuestionGroups.Item("Species-Finish-Color")
        QuestionObjectFJPECAS = QGpFingerjointSillNo.Questions.Item("Fingerjoint Sill Nosing")

        ' The charge applies to Heritage K-Kron2 windows without a clad profile and with a
        ' pine-bearing species choice, when a standard sill nosing is selected, the fingerjoint
        ' sill-nosing question is hidden and standard fingerjoints are chosen. Tilt turns are
        ' excluded.
        If (CladProfileMast = "No" Or CladProfileMast = "") AndAlso
           (IsWindow And oWindow.SeriesName = "Heritage Series" And
            (sExteriorFinishType = "K-Kron2" Or sExteriorFrameFinishExtrusion = "K-Kron2") And
            (ChangeSpeciesFrame = "Leave All Pine" Or ChangeSpeciesFrame = "Visible Interior" Or
             (ChangeSpeciesFrame = "Specify" And sExteriorWoodSpeciesAccessory <> "Pine")) And
            Not IsTiltTurn) AndAlso
           (SillNosingSelection <> "No Sill Nosing" And SillNosingSelection <> "Custom Sill Nosing") AndAlso
           (Not QuestionObjectFJPECAS.Visible And FingerJoint = "Standard Fingerjoints") Then

            If Not IsBowBay Then
                ' The charge is the exterior width in feet times the attribute "215" rate keyed by
                ' dDHingeing. A 36-wide unit at 4 gives 12. Bow and bay units use the same
                ' formula.
                Dim dFingerjointRate As Single = oWindow.LookupPricingAttr(dDHingeing, "215", "-", "-", ipb)
                dSillNosingFingerjointPrice = SharedLibrary.MathHelpers.Round(iExtWidthOfBSWithoutSpokes / 12 * dFingerjointRate, 0.05, 2)
            ElseIf IsBowBay Then
                Dim dFingerjointRateBow As Single = oWindow.LookupPricingAttr(dDHingeing, "215", "-", "-", ipb)
                dSillNosingFingerjointPrice = SharedLibrary.MathHelpers.Round(iExtWidthOfBSWithoutSpokes / 12 * dFingerjointRateBow, 0.05, 2)
            End If

        End If

        ' The final price adds the total, the frame amount, the zero mull amount and the
        ' sill-nosing charge. Each was rounded on its own path, and no rounding is applied to the
        ' sum.
        ExteriorFinishPriceTotal = ExteriorFinishPriceTotal + ExteriorFinishPriceSashExtrusions + ExteriorFinishPriceMullExt1 + dSillNosingFingerjointPrice

        Return ExteriorFinishPriceTotal

    End Function
#End Region
End Class
